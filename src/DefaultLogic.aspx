<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DefaultLogic.aspx.vb" Inherits="WEndSession" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <title>Sesión finalizada</title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="form1" runat="server">
        <div id="MyDiv" runat="server" class="container-fluid">
            <div id="Msj1" runat="server" style="display: none;">La sesión ha finalizado</div>
            <div id="Msj2" runat="server" style="display: none;">Debido a un tiempo de inactividad la sesión ha caducado. Si quiere continuar deberá identificarse de nuevo</div>
            <input type="button" id="continuar" runat="server" value="Continuar" onclick="location.href='./Default.aspx';" />
            <input type="button" id="cerrar" runat="server" value="Cerrar" onclick="window.close();" />
            <div id="Reconectar" runat="server" style="display: none;">
                <a href="./Default.aspx">Volver a conectar</a>
            </div>
        </div>
    </form>
</body>
</html>
