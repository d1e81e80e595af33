' __ExWs: stand-in for the outside web-service client library of the same name (not available here), written
' from its caller in Default.aspx.vb. REE_RegistroUsuario posts user and application code to the access
' registration service at the given address (here stubs/ServiciosAcceso, /registro), which answers "OK".
Imports System.Collections.Specialized
Imports System.Net

Namespace __ExWs

    Public Class ExWs
        Public Shared Function REE_RegistroUsuario(ByVal UrlServicio As String, ByVal Usuario As String, ByVal CodigoAplicacion As String, ByRef ErrMsg As String) As Boolean
            Try
                Dim Respuesta As String
                Using C As New WebClient
                    Respuesta = Text.Encoding.UTF8.GetString(C.UploadValues(UrlServicio, New NameValueCollection From {{"usuario", Usuario}, {"aplicacion", CodigoAplicacion}})).Trim
                End Using
                If Respuesta = "OK" Then Return True
                ErrMsg = Respuesta
            Catch ex As Exception
                ErrMsg = ex.Message
            End Try
            Return False
        End Function
    End Class

End Namespace
