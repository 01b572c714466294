<%@ Control Language="C#" AutoEventWireup="false" Inherits="controles_grilla" %>
<asp:GridView ID="grv_datos" runat="server" AllowPaging="true" DataKeyNames="id" AutoGenerateColumns="true" CssClass="grilla" SelectedRowStyle-CssClass="seleccionada" />
