<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFDebug.aspx.vb" Inherits="WFDebug" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <meta name="viewport" content="width=device-width, initial-scale=1">
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Debug</title>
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
                                    <ul class="nav navbar-nav navbar-left">
                                        <li><a href="#/adminApp">
                                            <i class="fa fa-home"></i>
                                        </a></li>
                                    </ul>
                                    <p class="navbar-text">Aquí debería salir el título de la página</p>
                                    <ul class="nav navbar-nav navbar-right">
                                        <li class="dropdown"><a href="#" class="dropdown-toggle" data-toggle="dropdown">Aquí debería salir el dropdown usuario<i class="fa fa-caret-down"></i></a>
                                            <ul class="dropdown-menu">
                                                <li><a href="#/adminUsuario/perfil">Mi perfil&nbsp;<i
                                                        class="fa fa-user"></i></a></li>
                                                <li><a href="#/">Salir
                                                    <i class="fa fa-mail-reply"></i></a></li>
                                            </ul>
                                        </li>
                                    </ul>
                                </div>
                            </nav>
                        </div>
                    </div>
                    <div class="container-fluid header">

                    </div>
                </div>
            </div>
        </div>
        <div class="nav containerButtons" style="padding-left: 20px;">
            <input id="WFDebug_Limpiar" runat="server" value="Limpiar" class="btn" type="button" />
            <input id="WFDebug_Reanudar" runat="server" value="Reanudar" class="btn" type="button" />
            <input id="WFDebug_Pausar" runat="server" value="Pausar" class="btn" type="button" />
            <div id="WFDebug_Filtro" runat="server" data-toggle="modal" data-target="#WFDebug_MdlActMd" class="btn navbar-btn btn-default toggleFiltros">Filtrar resultados</div>
        </div>
        <div style="height: 40px">
            &nbsp;
               
        </div>
        <div class="modal fade" id="WFDebug_MdlActMd" tabindex="-1" role="dialog" aria-labelledby="myModalLabel" aria-hidden="true">
            <div class="modal-dialog">
                <div class="modal-content">
                    <div class="modal-header">
                        <h4 id="WFDebug_MdlActMd_title" runat="server">Filtrar resultados</h4>
                    </div>
                    <div class="modal-body" style="font-family: Consolas, Courier, Courier New;">
                        <div id="cajaFirefox" style="overflow-y: scroll; overflow-x: hidden; white-space: pre; height: 500px;"></div>
                    </div>
                    <div class="modal-footer">
                        <button class="btn btn-primary ocultar" type="button">Ocultar</button>
                    </div>
                </div>
            </div>
        </div>
    </form>
    <script src="Js/jquery/jquery-1.12.3.min.js" type="text/javascript"></script>
    <script src="Js/twbs/bootstrap-3.3.5/dist/js/bootstrap.min.js" type="text/javascript"></script>
    <script src="Js/moment/moment.js" type="text/javascript"></script>
</body>
</html>
