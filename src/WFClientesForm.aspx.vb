''' <summary>
''' Code-behind page class that adds nothing to the inherited Page.
''' </summary>
Public Class WFClientesForm
    Inherits System.Web.UI.Page


End Class
