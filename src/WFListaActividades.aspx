<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFListaActividades.aspx.vb" Inherits="WFListaActividades" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Actividades</title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="form1" runat="server">
        <table runat="server" id="TablaActividades" class="table PWTabla"></table>
    </form>
</body>
</html>
