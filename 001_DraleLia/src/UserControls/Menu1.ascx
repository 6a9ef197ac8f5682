<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Menu1" %>
<asp:Panel ID="Panel1" runat="server" CssClass="menu">
  <telerik:RadMenu ID="RadMenu1" runat="server" />
  <telerik:RadMenu ID="RadMenu2" runat="server">
    <Items>
      <telerik:RadMenuItem Text="Hilfe" Target="_blank" Visible="false" />
    </Items>
  </telerik:RadMenu>
</asp:Panel>
