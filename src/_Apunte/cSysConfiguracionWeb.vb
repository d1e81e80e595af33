Imports _Comunes

Namespace _Apunte

    ''' <summary>Elemento de configuración o de visibilidad de la aplicación o de un usuario.</summary>
    <Serializable>
    Public Class cItemConfWeb
        Public Enum eTipo
            ControlVacio = 0
            Simple_Texto_but_checkbox = 1
            SoloTextBox = 2
            Texto_but_Chk = 3
        End Enum

        Public Property Id As String
        Public Property Value As Boolean
        Public Property Value2 As String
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
    End Class

    ''' <summary>
    ''' Configuración (sys_configuracionweb): las claves comunes (dni 0) y, al cargar por DNI, las del
    ''' usuario en lugar de las comunes. Items va por clave.
    ''' </summary>
    <Serializable>
    Public Class cSysConfiguracionWeb
        Protected pCom As cComunArea
        Public ReadOnly Property Items As New Collection

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Function LoadComunes() As Boolean
            Return LoadXDNI("0")
        End Function

        Public Function LoadXDNI(ByVal DNI As String) As Boolean
            Items.Clear()
            Dim S As New cSelect_(pCom.BaseDatos, "SELECT id, clave, habilitado, valor, dni, tipo, modificablexdni, descripcion FROM sys_configuracionweb WHERE dni = 0 OR dni = @dni ORDER BY clave, dni", "@dni", CInt(Val(DNI)))
            Do Until S.EOF
                Dim Clave = CStr(S.Campo("clave"))
                If Items.Contains(Clave) Then Items.Remove(Clave)
                Items.Add(New cItemConfWeb(S.Campo("id").ToString, Clave, CBool(S.Campo("habilitado")), CStr(S.Campo("valor")), S.Campo("dni").ToString,
                                           CType(CInt(S.Campo("tipo")), cItemConfWeb.eTipo), CBool(S.Campo("modificablexdni")), CStr(S.Campo("descripcion"))), Clave)
                S.Siguiente()
            Loop
            Return True
        End Function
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
            Visibilidades.Clear()
            Dim S As New cSelect_(pCom.BaseDatos, "SELECT id, clave, visible, dni FROM sys_visibilidadesweb WHERE dni = 0 OR dni = @dni ORDER BY clave, dni", "@dni", CInt(Val(DNI)))
            Do Until S.EOF
                Dim Clave = CStr(S.Campo("clave"))
                If Visibilidades.Contains(Clave) Then Visibilidades.Remove(Clave)
                Visibilidades.Add(New cItemConfWeb(S.Campo("id").ToString, Clave, CBool(S.Campo("visible")), String.Empty, S.Campo("dni").ToString,
                                                   cItemConfWeb.eTipo.Simple_Texto_but_checkbox, True, String.Empty), Clave)
                S.Siguiente()
            Loop
            Return True
        End Function
    End Class

    ''' <summary>Opción de la aplicación (sys_opciones).</summary>
    <Serializable>
    Public Class cSysOpcion
        Public ReadOnly Property Clave As String
        Public Property Valor As String

        Public Sub New(ByVal Clave As String, ByVal Valor As String)
            Me.Clave = Clave
            Me.Valor = Valor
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
            Dim S As New cSelect_(pCom.BaseDatos, "SELECT nombre, valor FROM sys_opciones ORDER BY nombre")
            Do Until S.EOF
                pOpciones.Add(New cSysOpcion(CStr(S.Campo(0)), CStr(S.Campo(1))), CStr(S.Campo(0)))
                S.Siguiente()
            Loop
            Return pOpciones
        End Function
    End Class

End Namespace
