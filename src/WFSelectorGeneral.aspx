<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFSelectorGeneral.aspx.vb" Inherits="WFSelectorGeneral" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <meta name="viewport" content="width=device-width, initial-scale=1">
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="~/Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Selector</title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="form1" runat="server">
        <div id="Info" runat="server" class="container-fluid">
            <div id="MyDiv" runat="server"></div>
            <div id="WFInfo_PieMsj" runat="server"></div>
        </div>
        <asp:Panel ID="Panel1" runat="server">
            <asp:Button ID="ButtonRet" runat="server" Text="Volver" CssClass="btn btn-default PWButton" />
        </asp:Panel>
        <div id="AdicionalInfo" runat="server">
            <div id="DivAdicionalInfo" runat="server"></div>
            <div id="OkCancel" runat="server"></div>
        </div>
        <iframe id="IfrDnx" runat="server" style="display: none"></iframe>
        <input type="hidden" id="infoprevent" runat="server" />
    </form>
</body>
</html>
