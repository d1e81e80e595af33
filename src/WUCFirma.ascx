<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WUCFirma.ascx.vb" Inherits="WUCFirma" %>
<table class="firma">
    <tr>
        <td id="cabecera" runat="server" class="cabecera"></td>
        <td><asp:ImageButton ID="ButtonResponderCancelar" runat="server" ImageUrl="Images/Vacio.gif" /></td>
    </tr>
    <tr>
        <td colspan="2"><iframe id="IframeFirma" runat="server" src="./HTMLVacia.htm" frameborder="0"></iframe></td>
    </tr>
</table>
<input type="hidden" id="AspnetTienecosasquedanasco" runat="server" />
<input type="hidden" id="Hidden1tmpval" runat="server" />
