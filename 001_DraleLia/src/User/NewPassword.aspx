<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.NewPassword" %>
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
    <h2>Neues Passwort anfordern</h2>
    <p>Benutzername<br /><telerik:RadTextBox ID="txtBenutzername" runat="server" /></p>
    <p>E-Mail-Adresse<br /><telerik:RadTextBox ID="txtEmail" runat="server" /></p>
    <p><telerik:RadCaptcha ID="RadCaptcha1" runat="server" ErrorMessage="Sicherheitscode falsch" /></p>
    <p><asp:Label ID="lblError" runat="server" CssClass="error" /></p>
    <p><telerik:RadButton ID="RadButton1" runat="server" Text="Passwort senden" /></p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
