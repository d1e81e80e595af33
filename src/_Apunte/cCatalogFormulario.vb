Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Formulario definido en la base de datos (sys_formularios) con sus campos
    ''' (sys_formularioscampos); cada campo lee y escribe su columna de su tabla en la fila IdRegistroDatos.
    ''' </summary>
    <Serializable>
    Public Class cCatalogFormulario
        Inherits cClaseBaseConCCom

        Public Enum eModoRenderizacion
            Normal
            HeightDeScroll
        End Enum

        ''' <summary>
        ''' Holds the fields keyed by id and the buttons keyed by "B" &amp; id, in load order. It is
        ''' replaced on each LoadXNombre.
        ''' </summary>
        Private pElementos As New Collection

        Public ReadOnly Property Nombre As String = String.Empty
        Public ReadOnly Property Titulo As String = String.Empty
        Public ReadOnly Property Ancho As Integer
        Public ReadOnly Property Alto As Integer
        ''' <summary>
        ''' Row id that CargarDatosDelformularioXId reads and GuardarValoresDelFormulario_ writes,
        ''' in every table of the form.
        ''' </summary>
        Public Property IdRegistroDatos As String = String.Empty
        Public Property IdRegistroDatosPadre As String = String.Empty

        Public Sub New(ByVal Com As cComunArea)
            MiCom = Com
        End Sub

        ''' <summary>Los campos del formulario (cCatalogFormularioElementoDiseno) en su orden, con su Id por clave.</summary>
        Public ReadOnly Property ElementosDiseno As Collection
            Get
                Return pElementos
            End Get
        End Property

        Public Function LoadXNombre(ByVal Nombre As String, ByVal Esquema As Object, ByVal p3 As Boolean, ByVal p4 As Boolean, ByVal ContratoId As String, ByVal p6 As String, ByVal p7 As Boolean) As Boolean
            ' A Nothing name is queried as "". When no form matches, False is returned and the
            ' previous state is kept.
            Dim S As New cSelect_(BaseDatos, "SELECT id, titulo, ancho, alto FROM sys_formularios WHERE nombre = @nombre", "@nombre", If(Nombre, ""))
            If S.EOF Then Return False
            _Nombre = Nombre
            ' CampoSiExiste supplies "" or 0 when a column is not in the result.
            _Titulo = CStr(S.CampoSiExiste("titulo", ""))
            _Ancho = CInt(S.CampoSiExiste("ancho", 0))
            _Alto = CInt(S.CampoSiExiste("alto", 0))
            ' A fresh collection keeps a second load from adding duplicate keys to the elements of
            ' the first.
            pElementos = New Collection
            Dim C As New cSelect_(BaseDatos, "SELECT id, etiqueta, tipo, tamano, tabla, columna FROM sys_formularioscampos WHERE formulario = @formulario ORDER BY orden, id", "@formulario", S.Campo("id"))
            Do Until C.EOF
                Dim E As New cCatalogFormularioElementoDiseno(C)
                pElementos.Add(E, E.Id)
                C.Siguiente()
            Loop
            ' Buttons go after the fields, so ElementosDiseno lists fields first.
            CargarBotones(S.Campo("id"))
            Return True
        End Function

        ''' <summary>Lee los valores de los campos de la fila Id de cada tabla; sin fila quedan vacíos.</summary>
        Public Sub CargarDatosDelformularioXId(ByVal Id As String, ByVal p2 As Boolean, ByVal p3 As Boolean, ByVal p4 As Boolean)
            ' Stored first so that a later save targets the same row.
            IdRegistroDatos = Id
            For Each Campos In CamposXTabla()
                ' Runs one SELECT per table. For example, fields nombre and alta on table clientes
                ' give "SELECT nombre, alta FROM clientes WHERE id = @id". Table and column names
                ' come from the field definitions.
                Dim S As New cSelect_(BaseDatos, "SELECT " & String.Join(", ", Campos.Select(Function(E) E.Columna)) & " FROM " & Campos.Key & " WHERE id = @id", "@id", Id)
                For Each E In Campos
                    ' When a table has no row for Id, each of its fields gets Nothing, which
                    ' PonerValor turns into "".
                    E.PonerValor(If(S.EOF, Nothing, S.Campo(E.Columna)))
                Next
            Next
        End Sub

        Public Sub LimpiarDatosDelFormulario(ByVal p1 As Boolean)
            For Each E As cCatalogFormularioElementoDiseno In pElementos
                ' Clears buttons as well, because they share pElementos.
                E.Valor = String.Empty
            Next
        End Sub

        ''' <summary>Escribe los valores en la fila IdRegistroDatos de cada tabla, que se crea si no existe (con el contrato de la sesión si la tabla lo lleva).</summary>
        Public Function GuardarValoresDelFormulario_(ByVal ContratoId As String, ByVal p2 As String, ByVal p3 As Boolean, ByVal p4 As Boolean, ByVal p5 As Boolean, ByVal p6 As Boolean, ByVal p7 As Boolean,
                                                     ByVal p8 As String, ByVal p9 As String, ByVal p10 As Boolean, ByVal p11 As Boolean, ByVal p12 As Boolean) As Boolean
            ' For each table, an UPDATE is tried first. For clientes with nombre and alta this is
            ' "UPDATE clientes SET nombre = @v0, alta = @v1 WHERE id = @id", with parameters
            ' {"@id", id, "@v0", …, "@v1", …}.
            For Each Campos In CamposXTabla()
                Dim L = Campos.ToList
                Dim Parametros As New List(Of Object) From {"@id", IdRegistroDatos}
                For i = 0 To L.Count - 1
                    Parametros.Add("@v" & i)
                    Parametros.Add(L(i).ValorParaBD)
                Next
                Dim Asignaciones = String.Join(", ", L.Select(Function(E, i) E.Columna & " = @v" & i))
                ' Zero affected rows means no row has that id, so the same parameters are reused
                ' for an INSERT.
                If BaseDatos.Ejecutar("UPDATE " & Campos.Key & " SET " & Asignaciones & " WHERE id = @id", Parametros.ToArray) = 0 Then
                    Dim Columnas = L.Select(Function(E) E.Columna).ToList
                    Dim Valores = L.Select(Function(E, i) "@v" & i).ToList
                    ' Looks in INFORMATION_SCHEMA for a column named contrato on this table. If
                    ' one exists, the session's contract id is added to the INSERT.
                    If Not New cSelect_(BaseDatos, "SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tabla AND COLUMN_NAME = 'contrato'", "@tabla", Campos.Key).EOF Then
                        Columnas.Add("contrato")
                        Valores.Add("@contrato")
                        Parametros.AddRange({"@contrato", MiCom.MiContratoId})
                    End If
                    ' The id is written explicitly from IdRegistroDatos rather than generated by
                    ' the database.
                    BaseDatos.Ejecutar("INSERT INTO " & Campos.Key & " (id, " & String.Join(", ", Columnas) & ") VALUES (@id, " & String.Join(", ", Valores) & ")", Parametros.ToArray)
                End If
            Next
            ' True is returned once every table has been processed.
            Return True
        End Function

        ''' <summary>
        ''' Drops buttons, then groups fields by their exact Tabla text. GroupBy keeps tables in the
        ''' order their first field appears.
        ''' </summary>
        Private Function CamposXTabla() As IEnumerable(Of IGrouping(Of String, cCatalogFormularioElementoDiseno))
            Return pElementos.Cast(Of cCatalogFormularioElementoDiseno).Where(Function(E) E.TipoElementoDiseno <> cCatalogFormularioElementoDiseno.eTipoElementoDiseno.Button).GroupBy(Function(E) E.Tabla)
        End Function
    End Class

End Namespace
