<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFInfo.aspx.vb" Inherits="WFInfo" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Información</title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="form1" runat="server">
        <div class="container-fluid">
            <div id="MyDiv" runat="server" class="mensaje"></div>
            <div id="WFInfo_PieMsj" runat="server"></div>
        </div>
    </form>
</body>
</html>
