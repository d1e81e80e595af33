Option Strict On
Option Explicit On


Partial Public Class WFListaActividades
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents TablaActividades As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
