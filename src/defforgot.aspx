<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="defforgot.aspx.vb" Inherits="defforgot" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server" id="Head1">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Contraseña olvidada</title>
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
                <span id="legReestablecerpassword" runat="server"></span>
                <asp:TextBox ID="TextBoxEmail" runat="server" CssClass=" form-control PWTextBox " />
                <asp:Button ID="ButtonAceptarLogin" runat="server" CssClass=" btn btn-default PWButton " />
            </div>
            <div id="PWDefault_system_message" runat="server">
                <div id="PWDefault_DivMensajeError" runat="server" class="PWMensajeError" EnableViewState="false"></div>
            </div>
        </form>
        <div id="DivLogueado" runat="server" style="display: none;"></div>
        <div class="PWPie"><%= PieDePaginaLogin %></div>
    </div>
</body>
</html>
