<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFEscogerContacto.aspx.vb" Inherits="WFSelectorContactos" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <title></title>
</head>
<body runat="server" class="body" id="Mybody">
    <form id="MyForm" runat="server">
    </form>
</body>
</html>
