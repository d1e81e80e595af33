Option Strict On
Option Explicit On


Partial Public Class defforgot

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
    '''Control Head1.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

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
    '''Control PWDefault_slogan2.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents PWDefault_slogan2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control txtTitulo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents txtTitulo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control legReestablecerpassword.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents legReestablecerpassword As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TextBoxEmail.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TextBoxEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control ButtonAceptarLogin.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonAceptarLogin As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control ControlesLogin.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ControlesLogin As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control PWDefault_DivMensajeError.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents PWDefault_DivMensajeError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control PWDefault_system_message.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents PWDefault_system_message As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control form1.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Control DivLogueado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivLogueado As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control contentlg.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents contentlg As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MyBody.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mueva la instancia del control generado del archivo del diseñador del campo de respaldo a este archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
