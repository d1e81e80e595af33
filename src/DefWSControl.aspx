<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DefWSControl.aspx.vb" Inherits="defwscontrol" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="_METAINFO" runat="server" name="defwscontrol_value1" content="" />
    <title></title>
</head>
<body>
    <form id="form1" runat="server">
        <div id="MiRespuesta" runat="server"></div>
    </form>
</body>
</html>
