<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFRedirect.aspx.vb" Inherits="WFRedirect" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta name="viewport" content="width=device-width, initial-scale=1">
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Redireccionando</title>
</head>
<body runat="server" id="MyBody" class="body">
    <form id="form1" runat="server">
        <div class="container-fluid">
            <div class="row">
                <div class="col-md-12">
                    <div class="row">
                        <div class="col-md-12">
                            <nav class="navbar navbar-inverse" role="navigation">
                                <div class="container-fluid">
                                </div>
                            </nav>
                        </div>
                    </div>
                    <div class="container-fluid header">

                    </div>
                </div>
            </div>
        </div>

        <div class="row">
            <div class="col-md-12">
                <div class="container-fluid">
                    <div id="DivCapaRecarga" runat="server" class="capaRecarga" style="display: none;">
                    </div>

                </div>
            </div>
        </div>
        <img runat="server" id="ImgCapaRecarga" class="watingImg" src="Images/ajax-loader-green-bg.gif" width="32" height="32" style="display: none;" />
    </form>
</body>
</html>
