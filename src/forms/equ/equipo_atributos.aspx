<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/Site.master" Inherits="paginas.equipo_atributos" %>
<asp:Content ContentPlaceHolderID="cph" runat="server">
  <h2>Atributos del equipo <asp:Label ID="lbl_equipo" runat="server" /></h2>
  <uc:atributos ID="atr" runat="server" />
  <asp:UpdatePanel ID="upp_accion" runat="server"><ContentTemplate><p>Acción de la barra: <asp:Label ID="lbl_accion" runat="server" /></p></ContentTemplate></asp:UpdatePanel>
</asp:Content>
