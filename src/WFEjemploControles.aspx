<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFEjemploControles.aspx.vb" Inherits="WFEjemploControles" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="WUCCabeceraPrincipal3" %>
<%@ Register Src="~/WUCFirma.ascx" TagPrefix="uc" TagName="WUCFirma" %>
<%@ Register Src="~/WUCResponder.ascx" TagPrefix="uc" TagName="WUCResponder" %>
<%@ Register Src="~/WUCNuevaActividad.ascx" TagPrefix="uc" TagName="WUCNuevaActividad" %>
<%@ Register Src="~/WCArbol.ascx" TagPrefix="uc" TagName="WCArbol" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <title>Ejemplo de controles</title>
    <link type="text/css" rel="stylesheet" href="Js/twbs/bootstrap-3.3.5/dist/css/bootstrap.min.css" />
</head>
<body runat="server" class="body" id="Mybody">
    <form id="form1" runat="server">
        <uc:WUCCabeceraPrincipal3 ID="BarraPrincipal" runat="server" />
        <input type="hidden" id="Hidden_IndicativoModal" runat="server" />
        <asp:Button ID="ButtonAbrirFirma" runat="server" Text="Firmar" />
        <asp:Button ID="ButtonAbrirRespuesta" runat="server" Text="Responder" />
        <div id="Resultado" runat="server"></div>
        <div id="PanelFirma" runat="server" style="display: none;">
            <uc:WUCFirma ID="WUCFirma1" runat="server" />
        </div>
        <div id="PanelResponder" runat="server" style="display: none;">
            <uc:WUCResponder ID="WUCResponder1" runat="server" />
        </div>
        <uc:WUCNuevaActividad ID="WUCNuevaActividad1" runat="server" />
        <uc:WCArbol ID="WCArbol1" runat="server" />
    </form>
    <script type="text/javascript">
        function AuxVolcarTextArea(id) { return true; }
    </script>
    <script src="Js/jquery/jquery-1.12.3.min.js" type="text/javascript"></script>
    <script src="Js/twbs/bootstrap-3.3.5/dist/js/bootstrap.min.js" type="text/javascript"></script>
</body>
</html>
