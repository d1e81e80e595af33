<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFLicencia.aspx.vb" Inherits="WFLicencia" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="JqueryUiCSS" type="text/css" rel="stylesheet" href="~/Js/twbs/bootstrap-3.3.5/dist/css/bootstrap.min.css" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Licencia</title>
</head>
<body runat="server" class="body" id="MyBody">
    <form id="form1" runat="server" enctype="multipart/form-data">
        <div class="container-fluid">
            <div id="DivLogo" runat="server"><img id="LogoLic" runat="server" src="Images/Vacio.gif" alt="" /></div>
            <div id="BloqueLicenciaActual" runat="server">
                <h4 id="WFLicencia_TxtLicenciaActual" runat="server"></h4>
                <div id="DivLicInfo" runat="server"></div>
            </div>
            <div id="BloqueSolicitudes" runat="server">
                <h4 id="WFLicencia_TxtSolicitudes" runat="server"></h4>
                <div id="DivLicRequest" runat="server"></div>
            </div>
            <div id="BloqueAcciones" runat="server">
                <asp:Button ID="ButtonCrearSolicitud" runat="server" CssClass="btn btn-default" />
                <asp:Button ID="ButtonDescargarLicencia" runat="server" CssClass="btn btn-default" />
                <asp:Button ID="ButtonEliminarLicencia" runat="server" CssClass="btn btn-default" />
            </div>
            <div id="BloqueCargarLicencia" runat="server">
                <h4 id="WFLicencia_TxtCargarLicencia" runat="server"></h4>
                <div id="DivLicApply" runat="server">
                    <asp:FileUpload ID="FileUploadCargarSolicitud" runat="server" />
                    <asp:Button ID="ButtonCargarSolicitud" runat="server" CssClass="btn btn-default" />
                </div>
            </div>
        </div>
    </form>
</body>
</html>
