Option Strict On
Option Explicit On

Partial Public Class WUCCabeceraPrincipal3

    '''<summary>
    '''bloqResalt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents bloqResalt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ltlMenuFacil control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltlMenuFacil As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''pnlMenuFacilBotonesPlan control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlMenuFacilBotonesPlan As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''avisos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents avisos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPTDmenufacil control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPTDmenufacil As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''menuGral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents menuGral As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''buscador control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents buscador As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''CPbusqueda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPbusqueda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPTDbusqueda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPTDbusqueda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPavisos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPavisos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPdesconectar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPdesconectar As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''CPayuda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPayuda As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''CPDevTools control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPDevTools As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''CPDevToolsMenu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPDevToolsMenu As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPDevToolsSP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPDevToolsSP As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPLoginDev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPLoginDev As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''CPusuario control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPusuario As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''CPmenufacil control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPmenufacil As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''bloque_menuPrincipal_DspButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents bloque_menuPrincipal_DspButton As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''CPTituloApp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPTituloApp As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ScLoginDev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScLoginDev As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''barraCero control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents barraCero As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PoltergeistLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PoltergeistLogo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''logo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents logo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''bloque_menuPrincipal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents bloque_menuPrincipal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPLanzador control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPLanzador As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''CPLanzadorMenu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPLanzadorMenu As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPLanzadorSP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPLanzadorSP As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''primeraBarra control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents primeraBarra As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CPTitulo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CPTitulo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''botonesMenu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents botonesMenu As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''segundaBarra control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents segundaBarra As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivKeepAlive control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivKeepAlive As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WUCBarraPrincipal2Div1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WUCBarraPrincipal2Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivLoginDev_close control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_close As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''DivLoginDev_titulo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_titulo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivLoginDev_info control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_info As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivLoginDev_tipologin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_tipologin As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivLoginDev_Disconnect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_Disconnect As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivLoginDev_usuario control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_usuario As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''DivLoginDev_pass control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_pass As Global.System.Web.UI.HtmlControls.HtmlInputPassword

    '''<summary>
    '''DivLoginDev_submit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev_submit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DivLoginDev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivLoginDev As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivUserInfo_Close control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivUserInfo_Close As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''DivUserInfo_Titulo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivUserInfo_Titulo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivUserInfo_body control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivUserInfo_body As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivUserInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivUserInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WUCCabeceraPrincipal3_HiddenForm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WUCCabeceraPrincipal3_HiddenForm As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
