<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WCArbol.ascx.vb" Inherits="WCArbol" %>
<div class="arbol"></div>
