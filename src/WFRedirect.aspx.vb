Imports _Comunes

Public Class WFRedirect
    Inherits System.Web.UI.Page
    Protected Sub Page_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete
        Try
            ' Any non-null "rwait" value shows the reload layer while the redirect happens.
            If Not cUtilCadena.IsNull(Request.QueryString("rwait")) Then
                DivCapaRecarga.Style("display") = "block"
            End If
            Dim Direccion As String
            Dim ix As Integer
            Direccion = Request.Url.ToString
            ' "?url=" is searched first, then "&url=". Everything after the match is kept, so
            ' "x.aspx?url=a.aspx?p=1&q=2" yields "a.aspx?p=1&q=2".
            ix = Direccion.ToLower.IndexOf("?url=")
            If ix < 0 Then
                ix = Direccion.ToLower.IndexOf("&url=")
            End If
            If ix > 0 Then
                Direccion = Direccion.Substring(ix + 5, Direccion.Length - 5 - ix)
                Dim Destino As Uri = Nothing
                ' The target is resolved against the current URL with backslashes turned into
                ' slashes. The onload redirect is set only when the scheme, host and port match;
                ' otherwise the page stays unchanged.
                If Uri.TryCreate(Request.Url, Direccion.Replace("\", "/"), Destino) AndAlso Destino.GetLeftPart(UriPartial.Authority) = Request.Url.GetLeftPart(UriPartial.Authority) Then
                    MyBody.Attributes("onload") = "location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(Direccion) & "';"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
