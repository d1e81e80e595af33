' AutenticadorExterno: stand-in for a customer's own authenticator, which cAutenticadorReflection loads by
' name (ASPX_DEFCUSTOM = "AutenticadorExterno.cAutenticadorExterno | service address"). It asks the
' stand-in sign-in service (stubs/ServiciosAcceso, /autenticar) and answers as cAutenticadorReflection expects.
Imports System.Collections.Specialized
Imports System.Net

Namespace AutenticadorExterno

    Public Class cAutenticadorExterno
        Private pUrl As String

        Public Sub New(ByVal Url As String)
            pUrl = Url
        End Sub

        Public Function Autenticar(ByVal Usuario As String, ByVal Password As String, ByRef CodigoError As String, ByRef Traza As String) As Boolean
            Try
                Dim Respuesta() As String
                Using C As New WebClient
                    Respuesta = Text.Encoding.UTF8.GetString(C.UploadValues(pUrl, New NameValueCollection From {{"usuario", Usuario}, {"password", Password}})).Trim.Split("|"c)
                End Using
                If Respuesta(0) = "OK" Then Return True
                CodigoError = If(Respuesta.Length > 1, Respuesta(1), Respuesta(0))
                Traza = String.Join(" ", Respuesta)
            Catch ex As Exception
                CodigoError = "SERVICIO"
                Traza = ex.Message
            End Try
            Return False
        End Function
    End Class

End Namespace
