<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DefaultAux.aspx.vb" Inherits="ASP.DefaultAux" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <title></title>
</head>
<body class="body">
    <form id="form1" runat="server">
    </form>
</body>
</html>
