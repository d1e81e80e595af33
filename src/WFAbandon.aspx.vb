' Ends the user's session on request. The page is prepared through PrepararPagina_ and
' OutFechaHora is called. The optional configured end page is read before Session.Abandon, because
' it comes from the shared object. With no end page, the client closes the window or falls back to
' an info message. Otherwise the server redirects to the end page.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports _Apunte

Public Class WFAbandon
    Inherits System.Web.UI.Page

#Region " EVENTOS  "

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Session.Abandon()
    End Sub
#End Region

    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strPaginaFinUsarWindowClose As String 'Dirección a donde redirigir cuando cerremos esta sesión
        ' Clears any onload from the markup, so only the script set below can run.
        MyBody.Attributes.Remove("onload")
        Dim MiCom As cComunArea = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, False, Nothing, True, False, False, 0, True)
        strPaginaFinUsarWindowClose = String.Empty
        If MiCom IsNot Nothing Then
            MiCom.OutFechaHora()
            If (MiCom.Habilitado("CONFIG_PAGINA_DE_FIN")) Then strPaginaFinUsarWindowClose = MiCom.Get_ConfigValue2("CONFIG_PAGINA_DE_FIN")
        End If
        Session.Abandon() 'Cerramos la sesión por medio de la propiedad Abandon
        If _Comunes.cUtilCadena.IsNull(strPaginaFinUsarWindowClose) Then
            ' If the browser refuses to close the window, the script then navigates to the info
            ' page with message msj0005.
            MyBody.Attributes("onload") = "window.close(); location.href='./WFInfo.aspx?msj=msj0005'"
        Else
            Response.Redirect(strPaginaFinUsarWindowClose)
        End If
    End Sub

End Class
