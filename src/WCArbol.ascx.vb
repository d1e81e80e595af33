Partial Class WCArbol
    Inherits System.Web.UI.UserControl

End Class
