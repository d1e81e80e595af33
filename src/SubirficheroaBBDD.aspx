<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="SubirficheroaBBDD.aspx.vb" Inherits="SubirFicheroABBDD" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <title></title>
</head>
<body>
    <form id="form1" runat="server">
        <div id="DivMensajeError" runat="server"></div>
    </form>
</body>
</html>
