Imports _Comunes

Namespace _Apunte

    ''' <summary>Elemento de configuración o de visibilidad de la aplicación o de un usuario.</summary>
    <Serializable>
    Public Class cItemConfWeb
        ''' <summary>
        ''' These numbers are what the tipo column stores: CargarPorClave casts the number to this
        ''' enum and Save writes CInt(Tipo). Changing a value therefore changes the meaning of
        ''' existing rows.
        ''' </summary>
        Public Enum eTipo
            ControlVacio = 0
            Simple_Texto_but_checkbox = 1
            SoloTextBox = 2
            Texto_but_Chk = 3
        End Enum

        ''' <summary>
        ''' An empty Id marks an item that Save will insert; otherwise it is the row id used in the
        ''' UPDATE.
        ''' </summary>
        Public Property Id As String
        Public Property Value As Boolean
        Public Property Value2 As String
        ''' <summary>
        ''' Owner of the item: empty for the application-wide row (dni 0), otherwise the user's DNI
        ''' as text. Save filters on it.
        ''' </summary>
        Public Property XDNI As String
        Public ReadOnly Property Clave As String
        Public ReadOnly Property Tipo As eTipo
        Public ReadOnly Property ModificableXDni As Boolean
        Public ReadOnly Property Descripcion As String

        Public Sub New(ByVal Id As String, ByVal Clave As String, ByVal Value As Boolean, ByVal Value2 As String, ByVal XDNI As String, ByVal Tipo As eTipo, ByVal ModificableXDni As Boolean, ByVal Descripcion As String)
            Me.Id = Id
            Me.Clave = Clave
            Me.Value = Value
            Me.Value2 = Value2
            Me.XDNI = XDNI
            Me.Tipo = Tipo
            Me.ModificableXDni = ModificableXDni
            Me.Descripcion = Descripcion
        End Sub

        ''' <summary>
        ''' Llena la colección, por clave, con las filas de la consulta de la aplicación (dni 0, XDNI vacío) y
        ''' las del DNI, que prevalecen sobre ellas.
        ''' </summary>
        Friend Shared Sub CargarPorClave(ByVal Coleccion As Collection, ByVal BaseDatos As cbasedatos, ByVal Consulta As String, ByVal DNI As String)
            ' The collection is emptied first, so each load replaces everything held before.
            Coleccion.Clear()
            ' DNI goes through Val and CInt, so "0", an empty or a non-numeric DNI reads only the
            ' common rows, while "7" reads rows with dni 0 and 7.
            Dim S As New cSelect_(BaseDatos, Consulta & " WHERE dni = 0 OR dni = @dni ORDER BY clave, dni", "@dni", CInt(Val(DNI)))
            Do Until S.EOF
                Dim Clave = CStr(S.Campo("clave"))
                Dim Propietario = CInt(S.Campo("dni"))
                ' Rows come sorted by clave and then dni, so for a positive dni the common row
                ' arrives first and is then removed and replaced. Clave X with rows for dni 0 and
                ' 7 ends as the dni 7 item, with XDNI "7". The removed key was the last one added,
                ' so adding at the end keeps the clave order.
                If Coleccion.Contains(Clave) Then Coleccion.Remove(Clave)
                ' A dni of 0 becomes an empty XDNI.
                Coleccion.Add(New cItemConfWeb(S.Campo("id").ToString, Clave, CBool(S.Campo("habilitado")), CStr(S.Campo("valor")), If(Propietario = 0, String.Empty, Propietario.ToString),
                                               CType(CInt(S.Campo("tipo")), eTipo), CBool(S.Campo("modificablexdni")), CStr(S.Campo("descripcion"))), Clave)
                S.Siguiente()
            Loop
        End Sub
    End Class

    ''' <summary>
    ''' Configuración (sys_configuracionweb): las claves comunes (dni 0) y, al cargar por DNI, las del
    ''' usuario en lugar de las comunes. Items va por clave.
    ''' </summary>
    <Serializable>
    Public Class cSysConfiguracionWeb
        Protected pCom As cComunArea
        ''' <summary>
        ''' Keyed by clave; Visual Basic Collection keys ignore case.
        ''' </summary>
        Public ReadOnly Property Items As New Collection

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Function LoadComunes() As Boolean
            Return LoadXDNI("0")
        End Function

        Public Function LoadXDNI(ByVal DNI As String) As Boolean
            ' CargarPorClave appends the WHERE and ORDER BY, so this text has to end at the table
            ' name.
            cItemConfWeb.CargarPorClave(Items, pCom.BaseDatos, "SELECT id, clave, habilitado, valor, dni, tipo, modificablexdni, descripcion FROM sys_configuracionweb", DNI)
            Return True
        End Function

        ''' <summary>Guarda los elementos del propietario XDNI ("" la aplicación); los que no tienen Id, como filas nuevas.</summary>
        Public Sub Save(ByVal XDNI As String)
            ' Only items owned by XDNI are written. Pass "" to save the common ones, which Val
            ' turns into dni 0 on insert.
            For Each I As cItemConfWeb In Items
                If I.XDNI <> XDNI Then Continue For
                ' After an insert the item's Id stays empty, because the new row id is not read
                ' back; a later LoadXDNI picks it up.
                If cUtilCadena.IsNull(I.Id) Then
                    pCom.BaseDatos.Ejecutar("INSERT INTO sys_configuracionweb (clave, valor, habilitado, dni, tipo, modificablexdni, descripcion) VALUES (@clave, @valor, @habilitado, @dni, @tipo, @modificablexdni, @descripcion)",
                                            "@clave", I.Clave, "@valor", If(I.Value2, ""), "@habilitado", I.Value, "@dni", CInt(Val(XDNI)), "@tipo", CInt(I.Tipo),
                                            "@modificablexdni", I.ModificableXDni, "@descripcion", If(I.Descripcion, ""))
                Else
                    ' Existing rows change only valor and habilitado; clave, tipo, owner and
                    ' descripcion stay as stored.
                    pCom.BaseDatos.Ejecutar("UPDATE sys_configuracionweb SET valor = @valor, habilitado = @habilitado WHERE id = @id", "@valor", If(I.Value2, ""), "@habilitado", I.Value, "@id", CInt(I.Id))
                End If
            Next
        End Sub

        ''' <summary>Las filas de usuario sin descripción toman la de la clave común.</summary>
        Public Sub ActualizarDescripciones()
            ' For each user row with an empty descripcion, copies the descripcion of the dni 0 row
            ' with the same clave. If there are several such rows it takes the largest; if there
            ' are none it writes an empty string.
            pCom.BaseDatos.Ejecutar("UPDATE sys_configuracionweb SET descripcion = COALESCE((SELECT MAX(g.descripcion) FROM sys_configuracionweb g WHERE g.dni = 0 AND g.clave = sys_configuracionweb.clave), '') WHERE dni <> 0 AND descripcion = ''")
        End Sub
    End Class

    ''' <summary>Visibilidades (sys_visibilidadesweb), como la configuración: Value dice si es visible.</summary>
    <Serializable>
    Public Class cSysVisibilidadesWeb
        Protected pCom As cComunArea
        Public ReadOnly Property Visibilidades As New Collection

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Function LoadComunes() As Boolean
            Return LoadXDNI("0")
        End Function

        Public Function LoadXDNI(ByVal DNI As String) As Boolean
            ' Reuses CargarPorClave by aliasing the columns. Visible is read as habilitado, so
            ' Value holds the visibility, and every item gets an empty valor, tipo 1
            ' (Simple_Texto_but_checkbox) and modificablexdni true.
            cItemConfWeb.CargarPorClave(Visibilidades, pCom.BaseDatos, "SELECT id, clave, visible AS habilitado, '' AS valor, dni, 1 AS tipo, true AS modificablexdni, descripcion FROM sys_visibilidadesweb", DNI)
            Return True
        End Function

        ''' <summary>
        ''' Applies the same owner filter and insert-or-update rule as cSysConfiguracionWeb.Save,
        ''' writing only clave, visible, dni and descripcion.
        ''' </summary>
        Public Sub Save(ByVal XDNI As String)
            For Each I As cItemConfWeb In Visibilidades
                If I.XDNI <> XDNI Then Continue For
                If cUtilCadena.IsNull(I.Id) Then
                    pCom.BaseDatos.Ejecutar("INSERT INTO sys_visibilidadesweb (clave, visible, dni, descripcion) VALUES (@clave, @visible, @dni, @descripcion)",
                                            "@clave", I.Clave, "@visible", I.Value, "@dni", CInt(Val(XDNI)), "@descripcion", If(I.Descripcion, ""))
                Else
                    pCom.BaseDatos.Ejecutar("UPDATE sys_visibilidadesweb SET visible = @visible WHERE id = @id", "@visible", I.Value, "@id", CInt(I.Id))
                End If
            Next
        End Sub

        Public Sub ActualizarDescripciones()
            pCom.BaseDatos.Ejecutar("UPDATE sys_visibilidadesweb SET descripcion = COALESCE((SELECT MAX(g.descripcion) FROM sys_visibilidadesweb g WHERE g.dni = 0 AND g.clave = sys_visibilidadesweb.clave), '') WHERE dni <> 0 AND descripcion = ''")
        End Sub
    End Class

    ''' <summary>Opción de la aplicación (sys_opciones).</summary>
    <Serializable>
    Public Class cSysOpcion
        Public ReadOnly Property Clave As String
        Public Property Valor As String
        Public ReadOnly Property Texto As String

        Public Sub New(ByVal Clave As String, ByVal Valor As String, Optional ByVal Texto As String = "")
            Me.Clave = Clave
            Me.Valor = Valor
            Me.Texto = Texto
        End Sub

        ''' <summary>
        ''' Matches the row by its nombre column. When no row has that name, the UPDATE changes
        ''' nothing.
        ''' </summary>
        Public Shared Sub UpdateXClave(ByVal BaseDatos As cbasedatos, ByVal Clave As String, ByVal Valor As String)
            BaseDatos.Ejecutar("UPDATE sys_opciones SET valor = @valor WHERE nombre = @nombre", "@valor", If(Valor, ""), "@nombre", Clave)
        End Sub
    End Class

    <Serializable>
    Public Class cSysOpciones
        Private pCom As cComunArea
        Private pOpciones As Collection

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>Las opciones, leídas de nuevo en cada llamada.</summary>
        Public Function GetTodasLasOpciones() As Collection
            pOpciones = New Collection
            Dim S As New cSelect_(pCom.BaseDatos, "SELECT nombre, valor, texto FROM sys_opciones ORDER BY nombre")
            Do Until S.EOF
                ' Fields are read by position in the SELECT (nombre, valor, texto), and each
                ' option is keyed by nombre. Reordering those columns shifts the values.
                pOpciones.Add(New cSysOpcion(CStr(S.Campo(0)), CStr(S.Campo(1)), CStr(S.Campo(2))), CStr(S.Campo(0)))
                S.Siguiente()
            Loop
            Return pOpciones
        End Function

        ''' <summary>Añade la opción, sin valor; False si el nombre no es válido (letras, cifras y _) o ya existe.</summary>
        Public Function Aniadir_Opcion(ByVal Nombre As String) As Boolean
            ' The name must start with a letter or underscore and continue with letters, digits or
            ' underscores: "_a1" passes, while "1a", "a-b" and Nothing fail.
            If Not Text.RegularExpressions.Regex.IsMatch(If(Nombre, ""), "^[A-Za-z_][A-Za-z0-9_]*$") Then Return False
            ' The duplicate check ignores case, as the Collection keys built in
            ' GetTodasLasOpciones do, so an existing "Foo" blocks "FOO".
            If Not New cSelect_(pCom.BaseDatos, "SELECT nombre FROM sys_opciones WHERE UPPER(nombre) = UPPER(@nombre)", "@nombre", Nombre).EOF Then Return False
            ' Only nombre is inserted; valor and texto get whatever the table assigns.
            pCom.BaseDatos.Ejecutar("INSERT INTO sys_opciones (nombre) VALUES (@nombre)", "@nombre", Nombre)
            Return True
        End Function
    End Class

End Namespace
