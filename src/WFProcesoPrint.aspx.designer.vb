Option Strict On
Option Explicit On

Partial Public Class WFProcesoPrint

    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Asunto As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Fecha As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Estado As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Descripcion As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
