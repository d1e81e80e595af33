<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFConfigVisib.aspx.vb" Inherits="WFConfigVisib" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <meta name="viewport" content="width=device-width, initial-scale=1">
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="~/Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <style id="DynamicStyles" runat="server" type="text/css" enableviewstate="false"></style>
    <title>Configuración</title>
</head>
<body runat="server" class="body" id="MyBody">
    <noscript id="errnoscript" runat="server">JavaScript</noscript>
    <form id="form1" runat="server">
        <div id="DivBloqueCabecera" runat="server" class="PWFondoCabecera">
            <div id="secciones" runat="server">
                <asp:Button ID="LBVisibilidaes" runat="server" Text="Visibilidades" CssClass="btn btn-default PWButton" />
                <asp:Button ID="LBConfiguracion" runat="server" Text="Configuración" CssClass="btn btn-default PWButton" />
                <asp:Button ID="LBOpciones" runat="server" Text="Opciones" CssClass="btn btn-default PWButton" />
                <asp:Button ID="LBSelector" runat="server" Text="Selector" CssClass="btn btn-default PWButton" />
                <input type="checkbox" id="CheckBoxDesarrollo" runat="server" />
                <asp:Button ID="ButtonCheckBoxDesarrollo" runat="server" Text="Desarrollo" CssClass="btn btn-default PWButton" />
            </div>
            <span id="TXTElmentovisible" runat="server"></span>
            <img id="LinkVolver" runat="server" alt="" />
            <asp:ImageButton ID="BTActEstatic" runat="server" CssClass="PWCabButton" />
            <asp:Button ID="BTEsquemaXMLHD" runat="server" Style="display: none" />
            <span id="BTEsquemaXMLV" runat="server" class="PWCabButton"></span>
            <asp:ImageButton ID="WFOpcionesButtonGuardarCambios2" runat="server" CssClass="PWCabButton" />
        </div>
        <asp:MultiView ID="MultiView" runat="server" ActiveViewIndex="1">
            <asp:View ID="visibilidades" runat="server">
                <table style="width: 100%"><tr><td id="DivVisibilidades" runat="server"></td></tr></table>
            </asp:View>
            <asp:View ID="Configuracion" runat="server">
                <table style="width: 100%"><tr><td id="DivConfiguracion" runat="server"></td></tr></table>
            </asp:View>
            <asp:View ID="Opciones" runat="server">
                <table style="width: 100%"><tr><td id="TDOpciones" runat="server">
                    <asp:TextBox ID="TxtNuevaOpcion" runat="server" CssClass="form-control PWTextBox" MaxLength="100" />
                    <asp:Button ID="BtnAniadirOpcion" runat="server" Text="Añadir opción" CssClass="btn btn-default PWButton" />
                    <div id="DivOpciones" runat="server"></div>
                </td></tr></table>
            </asp:View>
        </asp:MultiView>
        <div id="DivBotones2" runat="server"></div>
        <input type="hidden" id="infoprevent" runat="server" />
    </form>
    <script src="Js/jquery/jquery-1.12.3.min.js" type="text/javascript"></script>
    <script src="Js/twbs/bootstrap-3.3.5/dist/js/bootstrap.min.js" type="text/javascript"></script>
</body>
</html>
