<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_controles.controles_general_busquedaAvanzadaMultiple" %>
<asp:Panel ID="pnl_control" runat="server" CssClass="busquedaAvanzada">
  <asp:TextBox ID="txt_busqueda" runat="server" AutoPostBack="true" />
  <asp:TextBox ID="txt_buscado" runat="server" style="display:none" />
  <asp:RequiredFieldValidator ID="rfv_buscado" runat="server" ControlToValidate="txt_busqueda" Text="*" Visible="false" />
  <samm:BotonImagen ID="bti_busqueda" runat="server" CausesValidation="false" ImageUrl="~/images/botones/buscar.png" ToolTip="Buscar" />
  <asp:Label ID="lbl_buscado" runat="server" />
  <asp:HiddenField ID="hdd_id" runat="server" />
  <asp:HiddenField ID="hdd_estadoPop" runat="server" Value="1" />
  <asp:HiddenField ID="hdd_tbl_posX" runat="server" />
  <asp:HiddenField ID="hdd_tbl_posY" runat="server" />
  <asp:HiddenField ID="hdd_tbl_visible" runat="server" />
  <asp:HiddenField ID="hdd_valorSeleccionado_unresultado" runat="server" />
  <asp:LinkButton ID="lnk_nuevoDrp" runat="server" CausesValidation="false" style="display:none" />
</asp:Panel>
<table id="tbl_bocadilloBusquedaAvanzadaMultiple" runat="server" class="bocadillo" style="display:none"><tr><td id="td_textoBocadillo" runat="server"></td></tr></table>
<div id="divModal_bus" runat="server" class="modal" visible="false"></div>
<asp:UpdatePanel ID="UpdatePanel" runat="server" UpdateMode="Conditional"><ContentTemplate>
<table id="tbl_popup" runat="server" class="popup" visible="false">
  <tr id="tr_barratitulo" runat="server" class="barraTitulo"><td>
    <asp:Image ID="image" runat="server" ImageUrl="~/images/iconos/buscar.png" />
    <asp:Label ID="Label1" runat="server" Text="Búsqueda múltiple" />
  </td><td align="right">
    <img id="img_completoSincierre" runat="server" src="~/images/iconos/completo.png" visible="false" alt="" />
    <samm:BotonImagen ID="bti_cerrar" runat="server" CausesValidation="false" ImageUrl="~/images/botones/cerrar.png" ToolTip="Cerrar" />
  </td></tr>
  <tr><td colspan="2">
    <asp:Panel ID="pnl_buscar" runat="server">
      <asp:GridView ID="grd_buscar" runat="server" AutoGenerateColumns="false" ShowHeader="false" DataKeyNames="campo,lista">
        <Columns>
          <asp:BoundField DataField="titulo" />
          <asp:TemplateField><ItemTemplate>
            <asp:TextBox ID="txt_buscar" runat="server" Text='<%# Eval("valor") %>' Visible='<%# Eval("texto") %>' />
            <asp:DropDownList ID="drp_buscar" runat="server" Visible='<%# Eval("lista") %>' />
          </ItemTemplate></asp:TemplateField>
        </Columns>
      </asp:GridView>
      <samm:BotonImagen ID="imb_buscar" runat="server" CausesValidation="false" ImageUrl="~/images/botones/buscar.png" ToolTip="Buscar" />
      <samm:BotonImagen ID="imb_nuevo" runat="server" CausesValidation="false" ImageUrl="~/images/botones/nuevo.png" ToolTip="Nuevo" />
      <asp:Label ID="lbl_cantidad" runat="server" /> <asp:Label ID="lbl_cantidad2" runat="server" Text="0" />
    </asp:Panel>
    <asp:GridView ID="grd_busquedaMultiple" runat="server" AllowPaging="true" PageSize="5" AutoGenerateColumns="true" CssClass="grilla">
      <Columns>
        <asp:TemplateField>
          <HeaderTemplate><asp:CheckBox ID="chb_seleccionar" runat="server" /></HeaderTemplate>
          <ItemTemplate><asp:CheckBox ID="chb_seleccionar" runat="server" /><asp:Label ID="lbl_id" runat="server" Text='<%# Eval("id") %>' CssClass="invisible" /></ItemTemplate>
        </asp:TemplateField>
      </Columns>
    </asp:GridView>
    <samm:BotonImagen ID="imb_aceptar" runat="server" CausesValidation="false" ImageUrl="~/images/botones_rol/aceptar.png" ToolTip="Aceptar" />
  </td></tr>
</table>
</ContentTemplate></asp:UpdatePanel>
