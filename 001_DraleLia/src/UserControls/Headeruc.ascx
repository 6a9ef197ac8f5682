<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Header" %>
<telerik:RadSkinManager ID="RadSkinManager1" runat="server" />
<div class="header">
  <asp:Image ID="Image2" runat="server" AlternateText="Logo" />
  <asp:Label ID="SiteTitle" runat="server" CssClass="sitetitle" />
  <span class="login">
    <asp:Label ID="lblUsername" runat="server" />
    <asp:Label ID="lblStrich" runat="server" Text=" | " />
    <asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="~/Default.aspx?fnkt=Logout" Text="Abmelden" />
  </span>
</div>
