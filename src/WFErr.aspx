<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WFErr.aspx.vb" Inherits="WFErr" %>

<!DOCTYPE html>
<html lang="es">
<head runat="server">
    <meta charset="utf-8">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <link runat="server" id="MyStylesheet" type="text/css" rel="stylesheet" media="all" href="~/CssCmn/cCSS.css" />
    <title>Log</title>
</head>
<body class="body">
    <form id="form1" runat="server">
        <div class="container-fluid">
            <input type="text" id="WFErr_txtsearch" runat="server" placeholder="Texto" />
            <input type="text" id="WFErr_txtFechaDesde" runat="server" placeholder="dd/mm/aaaa" />
            <input type="text" id="WFErr_txtFechaHasta" runat="server" placeholder="dd/mm/aaaa" />
            <input type="button" id="WFErr_Buscar" runat="server" value="Buscar" onclick="WFErr_BuscarEnLog();" />
            <table id="WFErr_Resultado"></table>
        </div>
    </form>
    <script src="Js/jquery/jquery-1.12.3.min.js" type="text/javascript"></script>
    <script type="text/javascript">
        function WFErr_BuscarEnLog() {
            $.ajax({
                type: "POST", url: "WFErr.aspx/BuscarEnLog", contentType: "application/json; charset=utf-8", dataType: "json",
                data: JSON.stringify({ texto: $("#WFErr_txtsearch").val(), desde: $("#WFErr_txtFechaDesde").val(), hasta: $("#WFErr_txtFechaHasta").val() }),
                success: function (r) {
                    var t = $("#WFErr_Resultado").empty();
                    $.each(r.d ? r.d.Filas : [], function (i, f) {
                        var tr = $("<tr/>");
                        $.each(f, function (k, v) { tr.append($("<td/>").text(v)); });
                        t.append(tr);
                    });
                }
            });
        }
    </script>
</body>
</html>
