<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DefaultNew.aspx.vb" Inherits="DefaultNew" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Cambiar Password</title>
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
                <div id="contlegReestablecerpassword" runat="server">
                    <span id="legReestablecerpassword" runat="server"><%= InstruccionesDeCambioPassword %></span>
                </div>
                <label id="txtUsuario" runat="server" for="TextBoxUser"></label>
                <asp:TextBox ID="TextBoxUser" runat="server" />
                <asp:CustomValidator ID="CustomValidatorU" runat="server" ControlToValidate="TextBoxUser" Display="Dynamic" />
                <div id="form_login_password" runat="server">
                    <label id="txtPassword" runat="server" for="VTextBoxOldPass"></label>
                    <asp:TextBox ID="VTextBoxOldPass" runat="server" TextMode="Password" CssClass=" form-control PWTextBox " />
                </div>
                <label id="txtNewPassword" runat="server" for="VTextBoxPass"></label>
                <asp:TextBox ID="VTextBoxPass" runat="server" TextMode="Password" CssClass=" form-control PWTextBox " />
                <label id="txtConfirmNewPassword" runat="server" for="VTextBoxPassConfirm"></label>
                <asp:TextBox ID="VTextBoxPassConfirm" runat="server" TextMode="Password" CssClass=" form-control PWTextBox " />
                <asp:Button ID="ButtonAceptarLogin" runat="server" CssClass=" btn btn-default PWButton " />
                <ul id="Aditional_Links" runat="server" class="PWLinks"></ul>
            </div>
            <div id="PWDefault_system_message" runat="server">
                <div id="PWDefault_DivMensajeError" runat="server" class="PWMensajeError" EnableViewState="false"></div>
            </div>
            <asp:HiddenField ID="HTextBoxOldPass" runat="server" />
            <asp:HiddenField ID="HTextBoxPass" runat="server" />
            <asp:HiddenField ID="HTextBoxPassConfirm" runat="server" />
        </form>
        <div id="DivLogueado" runat="server" style="display: none;"></div>
        <div class="PWPie"><%= PieDePaginaLogin %></div>
    </div>
</body>
</html>
