<%@ Control Language="C#" AutoEventWireup="false" Inherits="controles_general_fechaAvanzada" %>
<div id="dv_fecha" runat="server" class="fecha"><asp:TextBox ID="txt_fecha" runat="server" Columns="10" placeholder="dd/mm/aaaa" /> <asp:TextBox ID="txt_hora" runat="server" Columns="5" placeholder="hh:mm" /></div>
