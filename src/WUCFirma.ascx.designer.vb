Partial Public Class WUCFirma

    '''<summary>
    '''Control ButtonResponderCancelar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonResponderCancelar As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control cabecera.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents cabecera As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control IframeFirma.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents IframeFirma As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control AspnetTienecosasquedanasco.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents AspnetTienecosasquedanasco As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control Hidden1tmpval.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Hidden1tmpval As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
