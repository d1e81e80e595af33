<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Defdes.aspx.vb" Inherits="Defdes" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Desarrollo</title>
</head>
<body runat="server" class="body" id="MyBody">
    <noscript id="errnoscript" runat="server">Es necesario habilitar JavaScript</noscript>
    <img id="PWDefault_Logo" runat="server" class="PWLogo" src="Images/Vacio.gif" alt="" />
    <div id="PWDefault_slogan1" runat="server" class="PWSlogan"></div>
</body>
</html>
