<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFFormulario.aspx.vb" Inherits="WFFormulario" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server" id="Head1">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <style runat="server" id="DynamicStyles" type="text/css"></style>
    <span runat="server" id="ScriptsCabecera"></span>
    <title></title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="MyForm" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <a runat="server" id="modalista" href="#"></a>
        <input type="hidden" runat="server" id="Hidden_IndicativoModal" />
        <div runat="server" id="DivCapaOpaca" class="capaOpaca"></div>
        <div runat="server" id="DivCapaModal" class="capaModal"></div>
        <div runat="server" id="DivCapaRecarga" class="capaRecarga" style="display: none;"></div>
        <img runat="server" id="ImgCapaRecarga" class="watingImg" src="Images/ajax-loader-green-bg.gif" width="32" height="32" style="display: none;" />
        <table style="width: 100%">
            <tr runat="server" id="TRCabecera">
                <td runat="server" id="WFFormulario_Cabecera">
                    <asp:ImageButton runat="server" ID="WFFormulario_GUARDARySALIR" />
                    <asp:ImageButton runat="server" ID="WFFormulario_GUARDAR" />
                    <span runat="server" id="WFFormulario_TituloCabecera" class="PWTitulo"></span>
                    <asp:ImageButton runat="server" ID="WFFormulario_CERRAR" OnClick="WFFormulario_CERRAR_Click" />
                </td>
            </tr>
            <tr>
                <td runat="server" id="TDFormulario">
                    <div runat="server" id="DivFormulario"></div>
                </td>
            </tr>
        </table>
        <input type="hidden" runat="server" id="HiddenINFO_TabVisible" />
        <asp:Button runat="server" ID="ButtonTouchedTab" style="display: none;" />
        <asp:HiddenField runat="server" ID="INFO_Tocado" />
        <asp:HiddenField runat="server" ID="INFO_position_scroll_info" />
        <input type="hidden" runat="server" id="HiddenInfo_RedimensionarIframe" value="1" />
        <input type="hidden" runat="server" id="HiddenCurrentValueFormXPage" />
        <div runat="server" id="DivCamposOcultos" style="display: none;"></div>
    </form>
</body>
</html>
