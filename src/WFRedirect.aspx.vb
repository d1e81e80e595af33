Imports _Comunes

Public Class WFRedirect
    Inherits System.Web.UI.Page
    Protected Sub Page_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete
        Try
            If Not cUtilCadena.IsNull(Request.QueryString("rwait")) Then
                DivCapaRecarga.Style("display") = "block"
            End If
            Dim Est As String
            Dim ix As Integer
            Est = Request.Url.ToString
            ix = Est.ToLower.IndexOf("?url=")
            If ix < 0 Then
                ix = Est.ToLower.IndexOf("&url=")
            End If
            If ix > 0 Then
                Est = Est.Substring(ix + 5, Est.Length - 5 - ix)
                Dim Destino As Uri = Nothing
                If Uri.TryCreate(Request.Url, Est.Replace("\", "/"), Destino) AndAlso Destino.GetLeftPart(UriPartial.Authority) = Request.Url.GetLeftPart(UriPartial.Authority) Then
                    MyBody.Attributes("onload") = "location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(Est) & "';"
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
