<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_controles.controles_busquedaAvanzada" %>
<%@ Register TagPrefix="uc" TagName="grilla" Src="grilla.ascx" %>
<asp:Panel ID="pnl_control" runat="server" CssClass="busquedaAvanzada">
  <asp:Label ID="lbl" runat="server" Visible="false" CssClass="lbl_texto" />
  <asp:DropDownList ID="drpListado" runat="server" />
  <asp:RequiredFieldValidator ID="rfvListado" runat="server" ControlToValidate="drpListado" Text="*" ErrorMessage="<%$ Resources:res_mensajes, camposObligatorios %>" />
  <samm:BotonImagen ID="imb_nuevoDRP" runat="server" Visible="false" CausesValidation="false" ImageUrl="~/images/botones/nuevo.png" ToolTip="Nuevo" />
  <samm:BotonImagen ID="imb_editaDRP" runat="server" Visible="false" CausesValidation="false" ImageUrl="~/images/botones/editar.png" ToolTip="Editar" />
  <asp:TextBox ID="txt_busqueda" runat="server" Visible="false" />
  <asp:TextBox ID="txt_buscado" runat="server" Visible="false" style="display:none" />
  <asp:RequiredFieldValidator ID="rfv_buscado" runat="server" ControlToValidate="txt_buscado" Text="*" ErrorMessage="<%$ Resources:res_mensajes, camposObligatorios %>" Visible="false" />
  <samm:BotonImagen ID="imb_busqueda" runat="server" Visible="false" CausesValidation="false" ImageUrl="~/images/botones/buscar.png" ToolTip="Buscar" />
  <samm:BotonImagen ID="imb_busquedaArbol" runat="server" Visible="false" CausesValidation="false" ImageUrl="~/images/botones/arbol.png" ToolTip="Árbol" />
  <samm:BotonImagen ID="imb_edita" runat="server" Visible="false" CausesValidation="false" ImageUrl="~/images/botones/editar.png" ToolTip="Editar" />
  <asp:Label ID="lbl_path" runat="server" CssClass="lbl_path" />
  <asp:Label ID="lbl_buscado" runat="server" />
  <asp:DropDownList ID="drp_aux" runat="server" Visible="false" style="display:none" />
  <asp:DropDownList ID="drp_auxFecha" runat="server" Visible="false" style="display:none" />
  <asp:DropDownList ID="drp_auxHora" runat="server" Visible="false" style="display:none" />
  <asp:HiddenField ID="hdi_drpselect" runat="server" />
  <asp:HiddenField ID="hdd_id" runat="server" />
  <asp:HiddenField ID="hddPosicionScroll" runat="server" />
  <asp:HiddenField ID="hdd_estadoPop" runat="server" Value="1" />
  <asp:HiddenField ID="hdd_tbl_posX" runat="server" />
  <asp:HiddenField ID="hdd_tbl_posY" runat="server" />
  <asp:HiddenField ID="hdd_tbl_visible" runat="server" />
  <asp:LinkButton ID="lnk_nuevoDrp" runat="server" CausesValidation="false" style="display:none" />
</asp:Panel>
<div id="divModal_bus" runat="server" class="modal" visible="false"></div>
<table id="tbl_popup" runat="server" class="popup" visible="false">
  <tr id="tr_barratitulo" runat="server" class="barraTitulo"><td>
    <asp:Image ID="image" runat="server" ImageUrl="~/images/iconos/buscar.png" />
    <asp:Label ID="Label1" runat="server" Text="Búsqueda avanzada" />
  </td><td align="right">
    <img id="img_completoSincierre" runat="server" src="~/images/iconos/completo.png" visible="false" alt="" />
    <samm:BotonImagen ID="btiCerrar" runat="server" CausesValidation="false" ImageUrl="~/images/botones/cerrar.png" ToolTip="Cerrar" />
  </td></tr>
  <tr><td colspan="2">
    <asp:Panel ID="pan_busqueda" runat="server">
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
      <samm:BotonImagen ID="imb_deseleccionar" runat="server" CausesValidation="false" ImageUrl="~/images/botones/deseleccionar.png" ToolTip="Quitar la selección" />
    </asp:Panel>
    <table id="tbl_grilla" runat="server"><tr><td><uc:grilla ID="grilla" runat="server" /></td></tr></table>
    <table id="tbl_arbol" runat="server" visible="false"><tr><td><asp:TreeView ID="trv" runat="server" PopulateNodesFromClient="false" EnableClientScript="false" /></td></tr></table>
  </td></tr>
</table>
