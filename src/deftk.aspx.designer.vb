Partial Public Class deftk

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''MyBody control.
    '''</summary>
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
