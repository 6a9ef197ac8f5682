<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.KontoInformationen" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Kontoinformationen</h2>
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" CssClass="error" />
    <p>Benutzername<br /><asp:TextBox ID="txtBenutzername" runat="server" />
      <asp:CustomValidator ID="CV1" runat="server" ControlToValidate="txtBenutzername" ErrorMessage="Der Benutzername ist schon vergeben." Text="*" /></p>
    <p>Passwort<br /><asp:TextBox ID="txtPasswort" runat="server" TextMode="Password" />
      <asp:RegularExpressionValidator ID="Regex3" runat="server" ControlToValidate="txtPasswort" ValidationExpression=".{6,}" ErrorMessage="Das Passwort braucht mindestens 6 Zeichen." Text="*" /></p>
    <p>Passwort wiederholen<br /><asp:TextBox ID="txtPasswort1" runat="server" TextMode="Password" />
      <asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtPasswort1" ControlToCompare="txtPasswort" ErrorMessage="Die Passwörter stimmen nicht überein." Text="*" /></p>
    <p>E-Mail-Adresse<br /><asp:TextBox ID="txtEMail" runat="server" />
      <asp:RegularExpressionValidator ID="Eegex1" runat="server" ControlToValidate="txtEMail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Die E-Mail-Adresse ist ungültig." Text="*" /></p>
    <p><telerik:RadCaptcha ID="RadCaptcha1" runat="server" ErrorMessage="Der Sicherheitscode ist falsch." /></p>
    <p><telerik:RadButton ID="btnSave" runat="server" Text="Speichern" /></p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
