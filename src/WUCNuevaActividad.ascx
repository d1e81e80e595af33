<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WUCNuevaActividad.ascx.vb" Inherits="WUCNuevaActividad" %>
<div id="Contenedor" runat="server">
    <table>
        <tr>
            <td id="NuevaActividadTitulo" runat="server" colspan="2">Nueva actividad</td>
        </tr>
        <tr>
            <td><asp:Label ID="LabelFechaProxActividad" runat="server" Text="Fecha" /></td>
            <td><input type="text" id="TextFechaProxima" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="LabelHoraActividad" runat="server" Text="Hora" /></td>
            <td><input type="text" id="THoraHM" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="LabelDuracionActividad" runat="server" Text="Duración" /></td>
            <td><input type="text" id="TDurEstimadaHM" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="LabelTipoActividad" runat="server" Text="Tipo de actividad" /></td>
            <td><select id="SelectTipoActividad" runat="server"></select></td>
        </tr>
        <tr>
            <td><asp:Label ID="LabelTipoProceso" runat="server" Text="Tipo de proceso" /></td>
            <td><select id="SelectTipoProceso" runat="server"></select></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label8" runat="server" Text="Asunto" /></td>
            <td><input type="text" id="TextAsunto" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="Label7" runat="server" Text="Copiar participantes" /></td>
            <td><input type="checkbox" id="CheckboxcopiarParticipantes" runat="server" /></td>
        </tr>
        <tr>
            <td colspan="2">
                <asp:Button ID="ButtonAceptar" runat="server" Text="Aceptar" />
                <asp:Button ID="ButtonCancelar" runat="server" Text="Cancelar" />
            </td>
        </tr>
    </table>
    <div id="DivScripts" runat="server"></div>
</div>
