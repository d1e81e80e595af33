<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="_Default" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server" id="Head1">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Iniciar sesión</title>
</head>
<body runat="server" class="body" id="MyBody">
    <noscript id="errnoscript" runat="server">Es necesario habilitar JavaScript</noscript>
    <div id="contentlg" runat="server" class="container PWLogin">
        <img id="PWDefault_Logo" runat="server" class="PWLogo" src="Images/Vacio.gif" alt="" />
        <div id="PWDefault_slogan1" runat="server" class="PWSlogan"><%= TituloLogin %></div>
        <div id="PWDefault_slogan2" runat="server" class="PWSlogan"><%= SubTituloLogin %></div>
        <div class="PWMensajeLogin"><%= MensajeLogin %></div>
        <form id="form1" runat="server">
            <div id="ControlesLogin" runat="server" class="PWControlesLogin">
                <h3 id="txtTitulo" runat="server"></h3>
                <label id="txtUsuario" runat="server" for="VTextBoxUser"></label>
                <asp:TextBox ID="VTextBoxUser" runat="server" />
                <asp:CustomValidator ID="CustomValidatorU" runat="server" ControlToValidate="VTextBoxUser" Display="Dynamic" />
                <label id="txtPassword" runat="server" for="VTextBoxPass"></label>
                <asp:TextBox ID="VTextBoxPass" runat="server" TextMode="Password" />
                <asp:Panel ID="pnlRecordar" runat="server">
                    <asp:CheckBox ID="chkRecordar" runat="server" />
                    <span id="lblRecordar" runat="server"></span>
                </asp:Panel>
                <div id="DivSeletorDeBaseDeDatos" runat="server" style="display: none;">
                    <asp:CheckBox ID="CheckBoxSelectorDeBaseDeDatos" runat="server" />
                    <div id="DivSeletorDeBaseDeDatosLista" runat="server"></div>
                </div>
                <div id="PWDefault_Captcha" runat="server" style="display: none;"></div>
                <asp:Button ID="ButtonAceptarLogin" runat="server" />
                <ul id="Aditional_Links" runat="server" class="PWLinks"></ul>
            </div>
            <div id="PWDefault_AdicionalLogin" runat="server"></div>
            <div id="PWDefault_system_info" runat="server">
                <div id="PWDefault_system_message" runat="server">
                    <div id="PWDefault_DivMensajeError" runat="server" class="PWMensajeError"></div>
                </div>
            </div>
            <div id="traza" runat="server"></div>
            <asp:HiddenField ID="HTextBoxPass" runat="server" />
            <asp:HiddenField ID="HTextBoxUser" runat="server" />
        </form>
        <div id="DivLogueado" runat="server" style="display: none;"></div>
        <div class="PWLeyenda"><%= LeyendaLogin %></div>
        <div class="PWPie"><%= PieDePaginaLogin %></div>
    </div>
</body>
</html>
