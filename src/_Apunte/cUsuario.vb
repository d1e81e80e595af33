Imports _Comunes

Namespace _Apunte

    ''' <summary>Usuario de la aplicación (tabla usuarios): DNI, alias y contraseña.</summary>
    <Serializable>
    Public Class cUsuario
        ''' <summary>
        ''' Not serialized, so a deserialized instance has no database and cannot load.
        ''' </summary>
        <NonSerialized> Private pBaseDatos As cbasedatos
        Public ReadOnly Property DNI As String = String.Empty
        Public ReadOnly Property UserAlias As String = String.Empty
        Public ReadOnly Property Password As String = String.Empty
        Public ReadOnly Property Email As String = String.Empty
        Public ReadOnly Property SuperAdministrador As Boolean
        Public ReadOnly Property CambiarPassword As Boolean

        Public Sub New(ByVal BaseDatos As cbasedatos)
            pBaseDatos = BaseDatos
        End Sub

        Private Function Cargar(ByVal Condicion As String, ByVal Valor As Object) As Boolean
            Dim S As New cSelect_(pBaseDatos, "SELECT dni, alias, password, email, superadministrador, cambiarpassword FROM usuarios WHERE " & Condicion, "@valor", Valor)
            If S.EOF Then Return False
            _DNI = S.Campo("dni").ToString
            _UserAlias = CStr(S.Campo("alias"))
            _Password = CStr(S.Campo("password"))
            _Email = CStr(S.Campo("email"))
            _SuperAdministrador = CBool(S.Campo("superadministrador"))
            _CambiarPassword = CBool(S.Campo("cambiarpassword"))
            Return True
        End Function

        Public Function LoadXDNI(ByVal DNI As String) As Boolean
            Dim N As Integer
            ' A non-numeric DNI returns False without querying; "00123" looks up 123.
            Return Integer.TryParse(DNI, N) AndAlso Cargar("dni = @valor", N)
        End Function

        Public Function LoadXAlias(ByVal UserAlias As String) As Boolean
            ' The alias is matched trimmed and without regard to case; Nothing becomes "".
            Return Cargar("lower(alias) = lower(@valor)", If(UserAlias, "").Trim)
        End Function

        Public Function LoadXContrato(ByVal Contrato As String) As Boolean
            Dim N As Integer
            ' The contract is turned into the user's dni through the empleados table; non-numeric
            ' text returns False without querying.
            Return Integer.TryParse(Contrato, N) AndAlso Cargar("dni = (SELECT dni FROM empleados WHERE contrato = @valor)", N)
        End Function
    End Class

End Namespace
