<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia._Default" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="styles/site.css" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h1><asp:Label ID="lbltitle" runat="server" /></h1>
    <asp:Panel ID="Panel1" runat="server" DefaultButton="RadButton1" CssClass="box">
      <asp:Label ID="Label4" runat="server" CssClass="error" />
      <p>Benutzername<br /><telerik:RadTextBox ID="txtBenutzername" runat="server" /></p>
      <p>Passwort<br /><telerik:RadTextBox ID="txtPasswort" runat="server" TextMode="Password" /></p>
      <p><telerik:RadButton ID="RadButton1" runat="server" Text="Anmelden" /></p>
      <p><asp:Label ID="lblErrormessage" runat="server" CssClass="error" /></p>
      <p><asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="~/User/NewPassword.aspx" Text="Passwort vergessen?" /></p>
      <p><asp:HyperLink ID="HyperLink2" runat="server" NavigateUrl="~/Firmen/Firmendaten1.aspx?RegisterAsCompany=True" Text="Als Firma registrieren" /></p>
      <p><asp:HyperLink ID="HyperLink3" runat="server" NavigateUrl="~/Lehrer/LehrerRegister.aspx" Text="Als Lehrperson registrieren" /></p>
      <p><asp:HyperLink ID="LnkFirmen" runat="server" Text="Informationen für Firmen" />
         <asp:HyperLink ID="lnkLehrer" runat="server" Text="Informationen für Lehrpersonen" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel1a" runat="server" CssClass="box">
      <p>Angemeldet als <asp:Label ID="Label3" runat="server" /></p>
      <p><telerik:RadButton ID="RadButton2" runat="server" Text="Abmelden" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server" CssClass="text">
      <asp:Label ID="Label2" runat="server" />
    </asp:Panel>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
