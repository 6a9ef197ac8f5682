<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Footer" %>
<div class="footer">
  <asp:ImageMap ID="ImageMap1" runat="server" ImageUrl="~/Bilder/footer.png" AlternateText="" />
  <asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="~/Default.aspx" Text="Startseite" />
</div>
