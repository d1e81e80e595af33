Imports System.Web
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Comprobación de la licencia al entrar: sin una licencia válida la página va a WFLicencia.aspx,
    ''' o a WFInfo.aspx con el motivo si la página de licencias está deshabilitada.
    ''' </summary>
    Public Class cCheckLc
        Public Sub Check(ByVal Com As cComunArea, ByVal Pagina As Page)
            Dim Mensaje As String = String.Empty
            If Com.ComprobarValidezDeLicencia(Mensaje) Then Exit Sub
            If Com.MostrarPaginaDeLicencia Then
                Pagina.Response.Redirect("./WFLicencia.aspx?app=" & HttpUtility.UrlEncode(Com.AppKey))
            Else
                cUtilMisc.MensajeRedirect(Mensaje, Pagina.Response, Pagina.Session)
            End If
        End Sub
    End Class

End Namespace
