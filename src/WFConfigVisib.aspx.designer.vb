Partial Public Class WFConfigVisib

    '''<summary>
    '''MiXUACOMPATIBLE control.
    '''</summary>
    Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta

    '''<summary>
    '''MyFavicon control.
    '''</summary>
    Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''MyStylesheet control.
    '''</summary>
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''errnoscript control.
    '''</summary>
    Protected WithEvents errnoscript As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DynamicStyles control.
    '''</summary>
    Protected WithEvents DynamicStyles As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LBVisibilidaes control.
    '''</summary>
    Protected WithEvents LBVisibilidaes As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LBConfiguracion control.
    '''</summary>
    Protected WithEvents LBConfiguracion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LBOpciones control.
    '''</summary>
    Protected WithEvents LBOpciones As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LBSelector control.
    '''</summary>
    Protected WithEvents LBSelector As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ButtonCheckBoxDesarrollo control.
    '''</summary>
    Protected WithEvents ButtonCheckBoxDesarrollo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CheckBoxDesarrollo control.
    '''</summary>
    Protected WithEvents CheckBoxDesarrollo As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''secciones control.
    '''</summary>
    Protected WithEvents secciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TXTElmentovisible control.
    '''</summary>
    Protected WithEvents TXTElmentovisible As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LinkVolver control.
    '''</summary>
    Protected WithEvents LinkVolver As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''BTActEstatic control.
    '''</summary>
    Protected WithEvents BTActEstatic As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''BTEsquemaXMLHD control.
    '''</summary>
    Protected WithEvents BTEsquemaXMLHD As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BTEsquemaXMLV control.
    '''</summary>
    Protected WithEvents BTEsquemaXMLV As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WFOpcionesButtonGuardarCambios2 control.
    '''</summary>
    Protected WithEvents WFOpcionesButtonGuardarCambios2 As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''DivBloqueCabecera control.
    '''</summary>
    Protected WithEvents DivBloqueCabecera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivVisibilidades control.
    '''</summary>
    Protected WithEvents DivVisibilidades As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''visibilidades control.
    '''</summary>
    Protected WithEvents visibilidades As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''DivConfiguracion control.
    '''</summary>
    Protected WithEvents DivConfiguracion As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Configuracion control.
    '''</summary>
    Protected WithEvents Configuracion As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''DivOpciones control.
    '''</summary>
    Protected WithEvents DivOpciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TxtNuevaOpcion control.
    '''</summary>
    Protected WithEvents TxtNuevaOpcion As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnAniadirOpcion control.
    '''</summary>
    Protected WithEvents BtnAniadirOpcion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TDOpciones control.
    '''</summary>
    Protected WithEvents TDOpciones As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Opciones control.
    '''</summary>
    Protected WithEvents Opciones As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''MultiView control.
    '''</summary>
    Protected WithEvents MultiView As Global.System.Web.UI.WebControls.MultiView

    '''<summary>
    '''DivBotones2 control.
    '''</summary>
    Protected WithEvents DivBotones2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''infoprevent control.
    '''</summary>
    Protected WithEvents infoprevent As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''MyBody control.
    '''</summary>
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
