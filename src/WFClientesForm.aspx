<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFClientesForm.aspx.vb" Inherits="WFClientesForm" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <meta name="viewport" content="width=device-width, initial-scale=1">
    <link runat="server" id="MyFavicon" rel="shortcut icon" href="Images/favicon.ico" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title></title>
</head>
<body runat="server" class="body" id="MyBody">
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
    </form>
</body>
</html>
