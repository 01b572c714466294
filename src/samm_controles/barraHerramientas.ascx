<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_controles.controles_barraHerramientas" %>
<table id="tblBotones" runat="server" class="barraHerramientas"><tr></tr></table>
<uc:estados ID="doc_estado" runat="server" Visible="false" />
