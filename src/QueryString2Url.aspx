<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="QueryString2Url.aspx.vb" Inherits="QueryString2Url" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <title></title>
</head>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
