Option Strict On
Option Explicit On


Partial Public Class Defdes

    '''<summary>
    '''Control MiXUACOMPATIBLE.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta

    '''<summary>
    '''Control MyFavicon.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control MyStylesheet.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control errnoscript.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents errnoscript As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control PWDefault_Logo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents PWDefault_Logo As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Control PWDefault_slogan1.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents PWDefault_slogan1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MyBody.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
