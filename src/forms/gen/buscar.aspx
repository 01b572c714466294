<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/Site.master" Inherits="paginas.buscar" %>
<asp:Content ContentPlaceHolderID="cph" runat="server">
  <h2>Búsquedas</h2>
  <asp:UpdatePanel ID="upp_busquedas" runat="server"><ContentTemplate>
  <table class="busquedas">
    <tr><td>Zona (obligatoria)</td><td><uc:busquedaAvanzada ID="bus_zona" runat="server" a_str_tabla="gen_zona" a_int_nivelXDefecto="1" /></td><td><asp:Label ID="lbl_zona" runat="server" /></td></tr>
    <tr><td>Zona (opcional, niveles 1 y 2) <asp:Button ID="btn_limpiar" runat="server" Text="Limpiar" CausesValidation="false" /></td><td><uc:busquedaAvanzada ID="bus_zonaOpcional" runat="server" a_str_tabla="gen_zona" a_int_nivelXDefecto="1" /></td><td><asp:Label ID="lbl_zonaOpcional" runat="server" /></td></tr>
    <tr><td>Equipo</td><td><uc:busquedaAvanzada ID="bus_equipo" runat="server" a_str_tabla="equ_equipo" /></td><td><asp:Label ID="lbl_equipo" runat="server" /></td></tr>
    <tr><td>Ubicación</td><td><uc:busquedaAvanzada ID="bus_ubicacion" runat="server" a_str_tabla="gen_ubicacion" a_bol_recursivoTodoelArbol="true" /></td><td><asp:Label ID="lbl_ubicacion" runat="server" /></td></tr>
    <tr><td>Modelo <asp:Button ID="btn_familias" runat="server" Text="Por familias" CausesValidation="false" /></td><td><uc:busquedaAvanzada ID="bus_modelo" runat="server" a_str_tabla="cat_catalogo.equipo" /></td><td><asp:Label ID="lbl_modelo" runat="server" /></td></tr>
    <tr><td>Prioridad</td><td><uc:busquedaAvanzada ID="bus_prioridad" runat="server" a_str_tabla="doc_prioridadDocumento" /></td><td>Fecha límite <asp:TextBox ID="txt_fechaLimite" runat="server" Columns="10" /> <asp:TextBox ID="txt_horaLimite" runat="server" Columns="5" /> <asp:Label ID="lbl_prioridad" runat="server" /></td></tr>
    <tr><td>Prefijo</td><td><uc:busquedaAvanzada ID="bus_prefijo" runat="server" a_str_tabla="doc_prefijo" /></td><td><asp:TextBox ID="txt_prefijo" runat="server" Columns="6" /></td></tr>
    <tr><td>Solicitante</td><td><uc:busquedaAvanzada ID="bus_solicitante" runat="server" a_str_tabla="seg_usuario" /></td><td><asp:TextBox ID="txt_solicitante" runat="server" ClientIDMode="Static" /></td></tr>
    <tr><td>Repuestos</td><td><uc:busquedaAvanzadaMultiple ID="bus_repuestos" runat="server" a_str_tabla="cat_catalogo.repuesto" /></td><td><asp:Label ID="lbl_repuestos" runat="server" /></td></tr>
    <tr><td>Sucursales</td><td><uc:busquedaAvanzadaMultiple ID="bus_sucursales" runat="server" a_str_tabla="ter_sucursal" /></td><td><asp:Label ID="lbl_sucursales" runat="server" /></td></tr>
  </table>
  </ContentTemplate></asp:UpdatePanel>
</asp:Content>
