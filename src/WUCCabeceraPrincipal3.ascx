<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WUCCabeceraPrincipal3.ascx.vb" Inherits="WUCCabeceraPrincipal3" EnableViewState="false" %>
<style id="bloqResalt" runat="server"></style>
<div id="WUCBarraPrincipal2Div1" runat="server" class="PWcabecera">
    <div id="barraCero" runat="server" class="PWBarraCero">
        <span id="CPLanzadorSP" runat="server" class="dropdown">
            <a id="CPLanzador" runat="server" class="dropdown-toggle" data-toggle="dropdown" href="#"></a>
            <div id="CPLanzadorMenu" runat="server" class="dropdown-menu"></div>
        </span>
        <span id="CPDevToolsSP" runat="server" class="dropdown">
            <a id="CPDevTools" runat="server" class="dropdown-toggle" data-toggle="dropdown"></a>
            <div id="CPDevToolsMenu" runat="server" class="dropdown-menu"></div>
        </span>
        <a id="CPLoginDev" runat="server" data-toggle="modal" data-target="#BarraPrincipal_DivLoginDev"></a>
        <div id="ScLoginDev" runat="server"></div>
        <div id="DivLoginDev" runat="server" class="modal fade" role="dialog">
            <div class="modal-dialog">
                <div class="modal-content">
                    <div class="modal-header">
                        <button id="DivLoginDev_close" runat="server" type="button" class="close" data-dismiss="modal">&times;</button>
                        <h4 id="DivLoginDev_titulo" runat="server" class="modal-title"></h4>
                    </div>
                    <div class="modal-body">
                        <div id="DivLoginDev_info" runat="server"></div>
                        <div id="DivLoginDev_tipologin" runat="server"></div>
                        <input type="text" id="DivLoginDev_usuario" runat="server" />
                        <input type="password" id="DivLoginDev_pass" runat="server" />
                        <div id="DivLoginDev_Disconnect" runat="server" style="display: none;"></div>
                    </div>
                    <div class="modal-footer">
                        <asp:Button ID="DivLoginDev_submit" runat="server" />
                    </div>
                </div>
            </div>
        </div>
        <a id="CPusuario" runat="server"></a>
        <a id="CPayuda" runat="server"></a>
        <a id="CPdesconectar" runat="server"></a>
    </div>
    <div id="primeraBarra" runat="server" class="navbar navbar-default">
        <a id="bloque_menuPrincipal_DspButton" runat="server" class="navbar-brand"></a>
        <div id="logo" runat="server"></div>
        <div id="PoltergeistLogo" runat="server"></div>
        <span id="CPTituloApp" runat="server" class="navbar-text"></span>
        <div id="bloque_menuPrincipal" runat="server"></div>
        <div id="botonesMenu" runat="server"></div>
        <div id="menuGral" runat="server">
            <span id="CPTDmenufacil" runat="server"><a id="CPmenufacil" runat="server"></a></span>
        </div>
    </div>
    <div id="segundaBarra" runat="server" class="PWcabecera_segundaBarra">
        <span id="CPTitulo" runat="server"></span>
    </div>
</div>
<span id="avisos" runat="server"><span id="CPavisos" runat="server"></span></span>
<div id="CPTDbusqueda" runat="server">
    <span id="CPbusqueda" runat="server"><input type="text" id="buscador" runat="server" /></span>
</div>
<div id="DivUserInfo" runat="server" class="modal fade" role="dialog">
    <div class="modal-dialog">
        <div class="modal-content">
            <div class="modal-header">
                <button id="DivUserInfo_Close" runat="server" type="button" class="close" data-dismiss="modal">&times;</button>
                <h4 id="DivUserInfo_Titulo" runat="server" class="modal-title"></h4>
            </div>
            <div id="DivUserInfo_body" runat="server" class="modal-body"></div>
        </div>
    </div>
</div>
<iframe id="DivKeepAlive" runat="server" style="display: none;"></iframe>
<asp:Literal ID="ltlMenuFacil" runat="server"></asp:Literal>
<asp:Panel ID="pnlMenuFacilBotonesPlan" runat="server" Style="display: none;"></asp:Panel>
<div id="WUCCabeceraPrincipal3_HiddenForm" runat="server" style="display: none;"></div>
