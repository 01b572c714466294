<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_general_atributos" %>
<asp:Label ID="lbl_modo" runat="server" CssClass="lbl_modo" />
<asp:Label ID="lbl_MensajeObli" runat="server" CssClass="lbl_obligatorio" Text="<%$ Resources:res_mensajes, camposObligatorios %>" />
<asp:ValidationSummary ID="vlsFormulario" runat="server" />
<asp:GridView ID="grvDatos" runat="server" AutoGenerateColumns="false" ShowHeader="false" CssClass="atributos">
  <Columns>
    <asp:TemplateField><ItemTemplate>
      <asp:Label ID="lbl_tituloSeccion" runat="server" Text='<%# Eval("titulo") %>' />
      <asp:Label ID="lbl_tipoAtributo" runat="server" Text='<%# Eval("cat_atributo_id_tipoAtributo") %>' style="display:none" />
      <asp:Label ID="lbl_id" runat="server" Text='<%# Eval("id") %>' style="display:none" />
      <asp:Label ID="lblIdAtributo" runat="server" style="display:none" />
      <samm:BotonImagen ID="bti_cargarTodo" runat="server" Visible="false" ImageUrl="~/images/botones/cargar_todo.png" ToolTip="Cargar todos los valores por defecto" />
    </ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate>
      <table><tr><td>
        <asp:TextBox ID="txtValor" runat="server" Columns="40" />
        <asp:TextBox ID="txlValor" runat="server" TextMode="MultiLine" Rows="3" Columns="40" />
        <asp:TextBox ID="txtValorNumerico" runat="server" Columns="12" />
        <asp:DropDownList ID="drpValor" runat="server" />
        <asp:CheckBoxList ID="chbValores" runat="server" RepeatDirection="Horizontal" />
        <uc:fechaAvanzada ID="fecValor" runat="server" />
        <asp:Label ID="lbl_unidad" runat="server" />
        <asp:TextBox ID="txtDescList" runat="server" Columns="30" />
        <asp:HyperLink ID="hypLink" runat="server" Target="_blank" Text="&#8599;" Visible="false" />
      </td><td id="tdSeccion" runat="server" class="valorDefecto">
        <asp:TextBox ID="txt_valorDef" runat="server" ReadOnly="true" />
        <asp:TextBox ID="txl_valorDef" runat="server" TextMode="MultiLine" Rows="3" ReadOnly="true" />
        <asp:TextBox ID="txt_ValorNumericoDef" runat="server" ReadOnly="true" />
        <asp:DropDownList ID="drp_valorDef" runat="server" Enabled="false" />
        <asp:CheckBoxList ID="chb_ValoresDef" runat="server" RepeatDirection="Horizontal" Enabled="false" />
        <asp:TextBox ID="txtDescListDef" runat="server" Visible="false" />
        <uc:fechaAvanzada ID="fec_valorDef" runat="server" />
        <samm:BotonImagen ID="bti_cargar" runat="server" Visible="false" ImageUrl="~/images/botones/cargar.png" ToolTip="Cargar el valor por defecto" />
      </td></tr></table>
    </ItemTemplate></asp:TemplateField>
  </Columns>
</asp:GridView>
<samm:BotonImagen ID="btiAceptar" runat="server" ImageUrl="~/images/botones/aceptar.png" AlternateText="Aceptar" Enabled="false" />
<asp:Label ID="lbl_mensaje" runat="server" CssClass="lbl_mensaje" />
