<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFEntradaIntra.aspx.vb" Inherits="WFEntradaIntra" CodePage="65001" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta name="viewport" content="width=device-width, initial-scale=1">
    <title>Entrada al servicio del portal para Estudios</title>
</head>
<body runat="server" id="MyBody">
    <form id="form1" runat="server">
    </form>
</body>
</html>
