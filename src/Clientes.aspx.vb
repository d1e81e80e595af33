Partial Public Class WFSelectorClientes
    Inherits System.Web.UI.Page

End Class
