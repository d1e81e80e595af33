Imports System.Web
Imports _Comunes

Namespace _Apunte

    ''' <summary>Validación de la entrada de un usuario en la aplicación.</summary>
    <Serializable>
    Public Class cLogin
        Public Property cCom As cComunArea
        Public Property Ultimo_Login As String = String.Empty
        Public Property RedirectTo As String = String.Empty
        Public Property ForzarCambioPassword As Boolean
        Public ReadOnly Property SinPassWord As Boolean

        Public Sub New(ByVal Com As cComunArea, ByVal Request As HttpRequest)
            cCom = Com
        End Sub

        ''' <summary>
        ''' Comprueba que el usuario existe y que la contraseña es la suya (salvo que la validación no
        ''' la compruebe). Con DetectarSinPassword, un usuario sin contraseña queda en SinPassWord.
        ''' </summary>
        Public Function ValidarLogin_XDNI(ByVal DNI As String, ByVal Password As String, ByVal Aplicacion As String, ByVal Dominio As String, ByVal Traza As String,
                                          ByVal DetectarSinPassword As Boolean, ByVal NoChequeaPasswordEnBD As Boolean, ByRef Mensaje As String, ByVal TipoAutenticacion As String) As Boolean
            _SinPassWord = False
            Dim Us As New cUsuario(cCom.BaseDatos)
            If Not Us.LoadXDNI(DNI) Then
                Mensaje &= "¬Usuario o contraseña incorrectos"
                Return False
            End If
            If Not NoChequeaPasswordEnBD Then
                If DetectarSinPassword AndAlso cUtilCadena.IsNull(Us.Password) Then
                    _SinPassWord = True
                    Mensaje &= "¬El usuario no tiene contraseña"
                    Return False
                End If
                If Us.Password <> If(Password, "") Then
                    Mensaje &= "¬Usuario o contraseña incorrectos"
                    Return False
                End If
            End If
            ForzarCambioPassword = ForzarCambioPassword OrElse Us.CambiarPassword
            Return True
        End Function
    End Class

End Namespace
