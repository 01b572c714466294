<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_doc_doc_estados" %>
<div class="estados"><asp:Literal ID="lit_estados" runat="server" /></div>
