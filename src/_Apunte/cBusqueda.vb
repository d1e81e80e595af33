Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Búsqueda guardada sobre una tabla (sys_busquedas): su formulario de criterios, guardados por
    ''' contrato, y la consulta que da los id de las filas que los cumplen.
    ''' </summary>
    <Serializable>
    Public Class cBusqueda
        Inherits cClaseBaseConCCom

        ''' <summary>
        ''' Query text read from the sqlids column. GetListaIDSResultadoBusqueda runs it with one
        ''' parameter for each form field, named "@" followed by that field's column.
        ''' </summary>
        Private pSqlIds As String

        Public ReadOnly Property Id As String = String.Empty
        Public ReadOnly Property Texto As String = String.Empty
        Public ReadOnly Property FormularioBusqueda As cCatalogFormulario
        Public ReadOnly Property PrimerVistazoAtributo As cPrimerVistazoAtributo

        Public Sub New(ByVal Com As cComunArea)
            MiCom = Com
        End Sub

        ''' <summary>
        ''' Matches the table name case-insensitively because lower() is applied on both sides. Each
        ''' search is loaded from the current row and keyed by its Id text, in id order.
        ''' </summary>
        Public Shared Function BusquedasXTabla(ByVal OO As cComunArea, ByVal pNombreDeLaTabla As String) As Collection
            Dim C As New Collection
            Dim S As New cSelect_(OO.BaseDatos, "SELECT id, texto, formulario, sqlids FROM sys_busquedas WHERE lower(tabla) = lower(@tabla) ORDER BY id", "@tabla", pNombreDeLaTabla)
            Do Until S.EOF
                Dim B As New cBusqueda(OO)
                B.Cargar(S)
                C.Add(B, B.Id)
                S.Siguiente()
            Loop
            Return C
        End Function

        Public Function LoadXId(ByVal Id As String) As Boolean
            Dim N As Integer
            ' A non-numeric Id returns False before any query runs, so the object is left
            ' unchanged.
            If Not Integer.TryParse(Id, N) Then Return False
            Dim S As New cSelect_(BaseDatos, "SELECT id, texto, formulario, sqlids FROM sys_busquedas WHERE id = @id", "@id", N)
            If S.EOF Then Return False
            Cargar(S)
            Return True
        End Function

        ''' <summary>
        ''' Reads the current row of S without moving the cursor; BusquedasXTabla advances it
        ''' itself. FormularioBusqueda stays Nothing when the named form does not load, and both
        ''' methods below require it to be loaded.
        ''' </summary>
        Private Sub Cargar(ByVal S As cSelect_)
            _Id = S.Campo("id").ToString
            _Texto = CStr(S.Campo("texto"))
            pSqlIds = CStr(S.Campo("sqlids"))
            _FormularioBusqueda = New cCatalogFormulario(MiCom)
            If Not _FormularioBusqueda.LoadXNombre(CStr(S.Campo("formulario")), Nothing, True, False, String.Empty, String.Empty, True) Then _FormularioBusqueda = Nothing
        End Sub

        ''' <summary>Los criterios guardados del contrato.</summary>
        Public Sub CargaDatosDelFormularioDeBusqueda(ByVal ContratoId As Integer)
            ' The contract id is used as the row id in every table the form's fields read.
            FormularioBusqueda.CargarDatosDelformularioXId(ContratoId.ToString, False, False, False)
        End Sub

        ''' <summary>Los id que cumplen los criterios del formulario, separados por comas ("" si ninguno).</summary>
        Public Function GetListaIDSResultadoBusqueda() As String
            ' Builds name/value pairs. For example, fields on the columns estado and alta give
            ' {"@estado", text, "@alta", date or DBNull}.
            Dim Parametros As New List(Of Object)
            For Each E As cCatalogFormularioElementoDiseno In FormularioBusqueda.ElementosDiseno
                Parametros.Add("@" & E.Columna)
                Parametros.Add(E.ValorParaBD)
            Next
            Dim S As New cSelect_(BaseDatos, pSqlIds, Parametros.ToArray)
            ' Takes the first column of each result row. Rows 4, 9 and 12 give "4,9,12", and no
            ' rows give "".
            Return String.Join(",", S.Tabla.Rows.Cast(Of DataRow).Select(Function(R) R(0).ToString))
        End Function
    End Class

End Namespace
