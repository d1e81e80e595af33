Imports System.Collections.Specialized
Imports System.Net
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Entrada por el servicio de identificación UF. ASPX_DEFUFLDAP = "url del servicio | acrónimo | servidor | dominio |
    ''' seguro | puerto": Logon valida en el servicio el ticket con que llega el usuario; Logon2, usuario y contraseña en su LDAP.
    ''' </summary>
    Public Class cUFLogin
        Private pUrl As String = String.Empty
        Public ReadOnly Property Acronimo As String = String.Empty
        Public ReadOnly Property Servidor As String = String.Empty
        Public ReadOnly Property Ok As Boolean
        Public ReadOnly Property ResultadoLogon As String = String.Empty
        Public ReadOnly Property ErrMsg As String = String.Empty
        Public ReadOnly Property ExcepcionTxt As String = String.Empty

        ''' <summary>
        ''' Split always yields at least one piece, so pUrl is set even for an empty Config. Pieces
        ''' from the third on are joined back with "|": "u | A | s | d | 1 | 636" gives Acronimo "A"
        ''' and Servidor "s | d | 1 | 636", the format that cUtilLoginLDAP.InicializarParametros
        ''' reads.
        ''' </summary>
        Public Sub InicializaParametros(ByVal Pagina As Page, ByVal Config As String)
            Dim Valores() As String = If(Config, String.Empty).Split("|"c)
            pUrl = Valores(0).Trim
            If Valores.Length > 1 Then _Acronimo = Valores(1).Trim
            If Valores.Length > 2 Then _Servidor = String.Join("|", Valores, 2, Valores.Length - 2).Trim
        End Sub

        ''' <summary>El servicio responde "OK|usuario" o "ERROR|mensaje"; Ok si el ticket es del usuario del formulario (user).</summary>
        Public Function Logon(ByVal Pagina As Page, ByVal Ticket As String, ByVal Datos As Object, ByVal Acronimo As String, ByVal IpCliente As String) As Boolean
            Try
                Dim Respuesta() As String
                Using C As New WebClient
                    ' UploadValues posts the ticket, the Acronimo argument (not the property) and
                    ' the client IP as form fields, and the reply is decoded as UTF-8.
                    Respuesta = Text.Encoding.UTF8.GetString(C.UploadValues(pUrl, New NameValueCollection From {
                        {"ticket", If(Ticket, "")}, {"acronimo", Acronimo}, {"ip", IpCliente}})).Split("|"c)
                End Using
                _ResultadoLogon = Respuesta(0).Trim
                _ErrMsg = If(Respuesta.Length > 1, Respuesta(1).Trim, String.Empty)
                ' With the reply "OK|user1", ErrMsg holds the user name, and Ok is True only when
                ' the posted form field user equals it, ignoring case. True from Logon only means
                ' the call completed; Ok carries the result.
                _Ok = ResultadoLogon = "OK" AndAlso String.Equals(ErrMsg, Pagina.Request.Form("user"), StringComparison.OrdinalIgnoreCase)
                Return True
            Catch ex As Exception
                ' On an exception, Ok keeps its earlier value.
                _ErrMsg = ex.Message
                _ExcepcionTxt = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Servidor is a whole LDAP configuration string. cUtilLoginLDAP2 looks up the uid under
        ''' the domain before binding, and ValidarUsuario writes its trace message into ErrMsg.
        ''' </summary>
        Public Function Logon2(ByVal Pagina As Page, ByVal Usuario As String, ByVal Password As String, ByVal Servidor As String, ByVal IpCliente As String) As Boolean
            Try
                Dim LDAP As New cUtilLoginLDAP2
                Dim Mensaje As String = String.Empty, MensajeUsuario As String = String.Empty
                If Not LDAP.InicializarParametros(Servidor, Mensaje) Then
                    _ErrMsg = Mensaje
                    _ExcepcionTxt = Mensaje
                    Return False
                End If
                _Ok = LDAP.ValidarUsuario(Usuario, Password, Mensaje, MensajeUsuario, _ErrMsg)
                _ResultadoLogon = If(Ok, "OK", "ERROR")
                Return True
            Catch ex As Exception
                _ErrMsg = ex.Message
                _ExcepcionTxt = ex.Message
                Return False
            End Try
        End Function
    End Class

End Namespace
