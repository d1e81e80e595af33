<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFPreviewAgenda.aspx.vb" Inherits="WFPreviewAgenda" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <title></title>
</head>
<body>
    <form id="form1" runat="server">
        <div id="MensajeError" runat="server"></div>
    </form>
</body>
</html>
