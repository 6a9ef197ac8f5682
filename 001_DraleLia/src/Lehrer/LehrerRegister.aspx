<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.LehrerRegister" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Registrierung Lehrperson</h2>
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" CssClass="error" />
    <asp:RequiredFieldValidator ID="RV11" runat="server" ControlToValidate="txtName" ErrorMessage="Name fehlt" Display="None" />
    <asp:RequiredFieldValidator ID="RV2" runat="server" ControlToValidate="txtVorname" ErrorMessage="Vorname fehlt" Display="None" />
    <asp:RequiredFieldValidator ID="RV5" runat="server" ControlToValidate="txtEMail" ErrorMessage="E-Mail-Adresse fehlt" Display="None" />
    <asp:RequiredFieldValidator ID="RV6" runat="server" ControlToValidate="txtUserName" ErrorMessage="Benutzername fehlt" Display="None" />
    <asp:RequiredFieldValidator ID="RV7" runat="server" ControlToValidate="txtPasswort1" ErrorMessage="Passwort fehlt" Display="None" />
    <asp:RequiredFieldValidator ID="RV8" runat="server" ControlToValidate="RadComboBox1" ErrorMessage="Schulhaus fehlt" Display="None" />
    <asp:RegularExpressionValidator ID="Eegex1" runat="server" ControlToValidate="txtEMail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="E-Mail-Adresse ungültig" Display="None" />
    <asp:RegularExpressionValidator ID="Regex2" runat="server" ControlToValidate="txtName" ValidationExpression=".{1,100}" ErrorMessage="Name zu lang" Display="None" />
    <asp:RegularExpressionValidator ID="RegexTel" runat="server" ControlToValidate="txtTelefon" ValidationExpression="[0-9 +()/-]{6,20}" ErrorMessage="Telefonnummer ungültig" Display="None" />
    <asp:RegularExpressionValidator ID="RegexNatel" runat="server" ControlToValidate="txtNatel" ValidationExpression="[0-9 +()/-]{6,20}" ErrorMessage="Natelnummer ungültig" Display="None" />
    <asp:Panel ID="MainPanel" runat="server" CssClass="box">
      <p><asp:Label ID="Label3" runat="server" Text="Anrede" /><br />
        <telerik:RadComboBox ID="txtAnredea" runat="server">
          <Items>
            <telerik:RadComboBoxItem Text="Frau" Value="Frau" />
            <telerik:RadComboBoxItem Text="Herr" Value="Herr" />
          </Items>
        </telerik:RadComboBox></p>
      <p>Name<br /><telerik:RadTextBox ID="txtName" runat="server" /></p>
      <p>Vorname<br /><telerik:RadTextBox ID="txtVorname" runat="server" /></p>
      <p><asp:Label ID="Label4" runat="server" Text="Schulhaus" /><br />
        <telerik:RadComboBox ID="RadComboBox1" runat="server" DataSourceID="SqlDataSource1" DataTextField="Bezeichnung" DataValueField="Schulhausnr" /></p>
      <p>Telefon<br /><telerik:RadTextBox ID="txtTelefon" runat="server" /> <asp:Label ID="lbltag" runat="server" Text="(tagsüber)" /></p>
      <p>Natel<br /><telerik:RadTextBox ID="txtNatel" runat="server" /></p>
      <p><asp:Label ID="Label2" runat="server" Text="E-Mail-Adresse" /><br /><telerik:RadTextBox ID="txtEMail" runat="server" /></p>
      <p><asp:Label ID="Label1" runat="server" Text="Benutzername" /><br /><telerik:RadTextBox ID="txtUserName" runat="server" />
        <asp:CustomValidator ID="CV1" runat="server" ControlToValidate="txtUserName" ErrorMessage="Der Benutzername ist schon vergeben." Text="*" /></p>
      <p>Passwort<br /><telerik:RadTextBox ID="txtPasswort1" runat="server" TextMode="Password" />
        <asp:RegularExpressionValidator ID="Regex3" runat="server" ControlToValidate="txtPasswort1" ValidationExpression=".{6,}" ErrorMessage="Das Passwort braucht mindestens 6 Zeichen." Text="*" /></p>
      <p>Passwort wiederholen<br /><telerik:RadTextBox ID="txtPasswort2" runat="server" TextMode="Password" />
        <asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtPasswort2" ControlToCompare="txtPasswort1" ErrorMessage="Die Passwörter stimmen nicht überein." Text="*" /></p>
      <p><telerik:RadCaptcha ID="RadCaptcha1" runat="server" ErrorMessage="Der Sicherheitscode ist falsch." /></p>
      <p><telerik:RadButton ID="btnRegister" runat="server" Text="Registrieren" /></p>
    </asp:Panel>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT Schulhausnr, Bezeichnung FROM Schulhaus WHERE aktiv=1 ORDER BY Bezeichnung" />
</form>
</body>
</html>
