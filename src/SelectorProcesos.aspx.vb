Partial Public Class WFSelectorProcesos
    Inherits System.Web.UI.Page

End Class
