<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="SelectorProcesos.aspx.vb" Inherits="WFSelectorProcesos" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server" id="Head1">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title></title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="form1" runat="server">
        <div id="DivSelectorProcesosPrincipal" runat="server">
            <div id="DivSelectorProcesosCabecera" runat="server">
                <input type="text" id="TextSelectorProcesosFiltrar" runat="server" />
                <asp:ImageButton ID="ButtonSelectorProcesosBuscar" runat="server" ImageUrl="Images/Vacio.gif" />
                <span id="TxtBuscar" runat="server">Buscar</span>
                <span id="TxtCancelar" runat="server">Cancelar</span>
            </div>
            <div id="DivSelectorProcesosTabla" runat="server">
            </div>
        </div>
    </form>
</body>
</html>
