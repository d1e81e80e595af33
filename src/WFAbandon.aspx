<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFAbandon.aspx.vb" Inherits="WFAbandon" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <title>Salir</title>
</head>
<body runat="server" id="MyBody">
    <noscript><div id="errnoscript" runat="server">Active JavaScript para cerrar la ventana.</div></noscript>
    <form id="form1" runat="server">
        <div id="content" runat="server"></div>
    </form>
</body>
</html>
