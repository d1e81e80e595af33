' Code-behind for a page whose load handler does nothing, so only its markup renders.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class WFVacia
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

        Catch ex As Exception

        End Try

    End Sub

End Class
