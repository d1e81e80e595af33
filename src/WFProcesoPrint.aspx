<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFProcesoPrint.aspx.vb" Inherits="WFProcesoPrint" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <style media="print">.noprint { display: none; }</style>
    <title></title>
</head>
<body class="body">
    <form id="form1" runat="server">
        <div class="container-fluid">
            <h3 id="Asunto" runat="server"></h3>
            <div><span id="Fecha" runat="server"></span> <span id="Estado" runat="server"></span></div>
            <div id="Descripcion" runat="server"></div>
            <input type="button" class="noprint" value="Imprimir" onclick="window.print();" />
        </div>
    </form>
</body>
</html>
