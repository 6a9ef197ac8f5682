<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.NewPasswordBestaetigung" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <p>Das Passwort wurde Ihnen per E-Mail zugestellt. Sie können sich hier anmelden.</p>
    <asp:Panel ID="Panel1" runat="server" DefaultButton="RadButton1" CssClass="box">
      <p>Benutzername<br /><telerik:RadTextBox ID="txtBenutzername" runat="server" /></p>
      <p>Passwort<br /><telerik:RadTextBox ID="txtPasswort" runat="server" TextMode="Password" /></p>
      <p><asp:HyperLink ID="HyperLink2" runat="server" NavigateUrl="~/User/NewPassword.aspx" Text="Passwort vergessen?" /></p>
      <p><telerik:RadButton ID="RadButton1" runat="server" Text="Anmelden" /></p>
      <p><asp:Label ID="lblErrorMessage" runat="server" CssClass="error" /></p>
    </asp:Panel>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
