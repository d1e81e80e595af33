<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="deftk.aspx.vb" Inherits="deftk" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <title></title>
</head>
<body runat="server" id="MyBody">
    <form id="form1" runat="server">
    </form>
</body>
</html>
