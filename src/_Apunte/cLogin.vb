Imports System.Web
Imports _Comunes

Namespace _Apunte

    ''' <summary>Validación de la entrada de un usuario en la aplicación.</summary>
    <Serializable>
    Public Class cLogin
        Public Enum eComplejidadPassword
            Ninguna = 0
            Baja = 1
            Media = 2
            Alta = 3
            MuyAlta = 4
        End Enum

        Public Property cCom As cComunArea
        Public Property Ultimo_Login As String = String.Empty
        Public Property RedirectTo As String = String.Empty
        Public Property ForzarCambioPassword As Boolean
        Public ReadOnly Property SinPassWord As Boolean

        Public Sub New(ByVal Com As cComunArea, ByVal Request As HttpRequest)
            cCom = Com
        End Sub

        ''' <summary>
        ''' Read from configuration on each access, with 50 passed as the default.
        ''' </summary>
        Public ReadOnly Property MaxCharLogin As Integer
            Get
                Return CInt(cCom.Get_ConfigValue2LongValue("LOGIN_MAXCHARLOGIN", 50))
            End Get
        End Property

        Public ReadOnly Property MaxCharPassWord As Integer
            Get
                Return CInt(cCom.Get_ConfigValue2LongValue("LOGIN_MAXCHARPASSWORD", 50))
            End Get
        End Property

        ''' <summary>
        ''' A new instance is built on each access, so every read reflects the current
        ''' configuration.
        ''' </summary>
        Public ReadOnly Property NewPassConfigInfo As cNewPassConfigInfo
            Get
                Return New cNewPassConfigInfo(cCom)
            End Get
        End Property

        ''' <summary>Número de clases de caracteres (minúsculas, mayúsculas, números, símbolos) que tiene la contraseña.</summary>
        Public Shared Function NivelComplejidadPassword(ByVal Password As String) As eComplejidadPassword
            ' Example: "abc1" has lower case and a digit, so level 2 (Media); "Ab1!" has all four
            ' classes, so MuyAlta; an empty string gives Ninguna. Spaces and any other non-letter,
            ' non-digit character count as symbols.
            If Password Is Nothing Then Return eComplejidadPassword.Ninguna
            Dim Nivel As Integer = 0
            If Password.Any(Function(c) Char.IsLower(c)) Then Nivel += 1
            If Password.Any(Function(c) Char.IsUpper(c)) Then Nivel += 1
            If Password.Any(Function(c) Char.IsDigit(c)) Then Nivel += 1
            If Password.Any(Function(c) Not Char.IsLetterOrDigit(c)) Then Nivel += 1
            Return CType(Nivel, eComplejidadPassword)
        End Function

        ''' <summary>
        ''' Comprueba que el usuario existe y que la contraseña es la suya (salvo que la validación no
        ''' la compruebe). Un usuario sin contraseña no entra y queda en SinPassWord; DetectarSinPassword decide el mensaje.
        ''' </summary>
        Public Function ValidarLogin_XDNI(ByVal DNI As String, ByVal Password As String, ByVal Aplicacion As String, ByVal Dominio As String, ByVal Traza As String,
                                          ByVal DetectarSinPassword As Boolean, ByVal NoChequeaPasswordEnBD As Boolean, ByRef Mensaje As String, ByVal TipoAutenticacion As String) As Boolean
            ' Reset first, so a value from an earlier call on this object does not survive.
            _SinPassWord = False
            Dim Us As New cUsuario(cCom.BaseDatos)
            If Not Us.LoadXDNI(DNI) Then
                ' Messages are appended to Mensaje, not assigned. An unknown user and a wrong
                ' password give the same text.
                Mensaje &= "¬Usuario o contraseña incorrectos"
                Return False
            End If
            ' With NoChequeaPasswordEnBD set, both password checks are skipped and only the user's
            ' existence counts.
            If Not NoChequeaPasswordEnBD Then
                If cUtilCadena.IsNull(Us.Password) Then
                    _SinPassWord = True
                    Mensaje &= If(DetectarSinPassword, "¬El usuario no tiene contraseña", "¬Usuario o contraseña incorrectos")
                    Return False
                End If
                ' A null Password is compared as an empty string.
                If Us.Password <> If(Password, "") Then
                    Mensaje &= "¬Usuario o contraseña incorrectos"
                    Return False
                End If
            End If
            ' The OR keeps a True set earlier on this object. The user's CambiarPassword flag can
            ' set it but never clear it.
            ForzarCambioPassword = ForzarCambioPassword OrElse Us.CambiarPassword
            Return True
        End Function

        ''' <summary>
        ''' Cambia la contraseña del usuario si la actual es la suya (un usuario sin contraseña la
        ''' estrena) y lo deja identificado en el área común.
        ''' </summary>
        Public Function ValidarLoginNewPass(ByVal DNI As String, ByVal Password As String, ByVal NewPassword As String, ByVal Aplicacion As String, ByVal Dominio As String,
                                            ByVal Traza As String, ByVal TipoAutenticacion As String, ByRef Mensaje As String) As Boolean
            Dim Us As New cUsuario(cCom.BaseDatos)
            ' Fails when the user is unknown, or when the user has a password and the given one
            ' differs. A user without a password passes whatever is given.
            If Not Us.LoadXDNI(DNI) OrElse (cUtilCadena.IsNotNull(Us.Password) AndAlso Us.Password <> If(Password, "")) Then
                Mensaje &= "¬Usuario o contraseña incorrectos"
                Return False
            End If
            ' cambiarpassword is cleared together with the new password. CInt needs Us.DNI to be
            ' numeric text.
            cCom.BaseDatos.Ejecutar("UPDATE usuarios SET password = @password, cambiarpassword = false WHERE dni = @dni", "@password", NewPassword, "@dni", CInt(Us.DNI))
            _SinPassWord = False
            ForzarCambioPassword = False
            ' The general data are loaded only after the new password is stored; then
            ' configuration and visibilities are reloaded.
            cCom.BuscarDatosGenerales_ConPersonalId_(Us.DNI)
            cCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)
            Return True
        End Function
    End Class

End Namespace
