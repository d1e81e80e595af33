<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFBusquedaForm.aspx.vb" Inherits="WFBusquedaForm" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <span runat="server" id="ScriptsCabecera"></span>
    <title>Búsquedas</title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <a runat="server" id="modalista" href="#"></a>
        <input type="hidden" runat="server" id="Hidden_IndicativoModal" />
        <div runat="server" id="DivCapaOpaca" class="capaOpaca"></div>
        <div runat="server" id="DivCapaModal" class="capaModal"></div>
        <div runat="server" id="DivCapaRecarga" class="capaRecarga" style="display: none;"></div>
        <img runat="server" id="ImgCapaRecarga" class="watingImg" src="Images/ajax-loader-green-bg.gif" width="32" height="32" style="display: none;" />
        <div runat="server" id="DivCabecera" class="header"></div>
        <div runat="server" id="DivBarra">
            <img runat="server" id="ImgSimboloExpand" alt="" />
        </div>
        <div runat="server" id="DivBusquedas"></div>
        <div runat="server" id="DivPaneles">
            <div runat="server" id="DivForm"></div>
            <div runat="server" id="DivBotones">
                <asp:LinkButton runat="server" ID="LinkButtonRefrescar" />
                <asp:LinkButton runat="server" ID="LinkButtonLimpiar" />
            </div>
        </div>
        <iframe runat="server" id="IframeResultados" src="./WFVacia.aspx" style="width: 100%; height: 400px; border: 0;"></iframe>
        <div runat="server" id="DivZonaControlesOcultos" style="display: none;">
            <input type="file" runat="server" id="FileUploadGenerico" />
            <input type="hidden" runat="server" id="FileUploadGenericoIDCampo" />
            <asp:Button runat="server" ID="FileUploadGenericoButton" />
        </div>
        <input type="hidden" runat="server" id="HiddenNombreIFRameContenedorDeEstaPagina" />
        <input type="hidden" runat="server" id="HiddenVistaform" />
        <input type="hidden" runat="server" id="HiddenCurrentValueFormXPage" />
    </form>
</body>
</html>
