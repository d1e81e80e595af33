<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WUCResponder.ascx.vb" Inherits="WUCResponder" %>
<div id="cabecera" runat="server" class="cabecera">
    <span id="Cabecera_Titulo" runat="server"></span>
    <asp:ImageButton ID="ImgResponderCancelar" runat="server" ImageUrl="Images/Vacio.gif" />
</div>
<asp:TextBox ID="TextBoxRespuesta" runat="server" TextMode="MultiLine" Rows="6" />
<div id="botones" runat="server">
    <asp:Button ID="ButtonResponderAceptar" runat="server" Text="Aceptar" />
    <asp:Button ID="ButtonResponderCancelar" runat="server" Text="Cancelar" />
</div>
<input type="hidden" id="AspnetTienecosasquedanasco" runat="server" />
<input type="hidden" id="Hidden1tmpval" runat="server" />
