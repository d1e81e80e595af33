<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFVacia.aspx.vb" Inherits="WFVacia" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title></title>
</head>
<body class="body">
    <form id="form1" runat="server">
    </form>
</body>
</html>
