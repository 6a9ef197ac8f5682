<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Firmendaten" %>
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<asp:ValidationSummary ID="ValidationSummary1" runat="server" CssClass="error" />
<asp:RequiredFieldValidator ID="RV11" runat="server" ControlToValidate="txtNameZ1" ErrorMessage="Firmenname fehlt" Display="None" />
<asp:RequiredFieldValidator ID="RV2" runat="server" ControlToValidate="txtStrasse" ErrorMessage="Strasse fehlt" Display="None" />
<asp:RequiredFieldValidator ID="RV3" runat="server" ControlToValidate="txtPLZ" ErrorMessage="PLZ fehlt" Display="None" />
<asp:RequiredFieldValidator ID="RV4" runat="server" ControlToValidate="txtOrt" ErrorMessage="Ort fehlt" Display="None" />
<asp:RequiredFieldValidator ID="RV5" runat="server" ControlToValidate="txtEmail" ErrorMessage="E-Mail-Adresse fehlt" Display="None" />
<asp:RequiredFieldValidator ID="RV6" runat="server" ControlToValidate="txtUsername" ErrorMessage="Benutzername fehlt" Display="None" Enabled="false" />
<asp:RequiredFieldValidator ID="RV7" runat="server" ControlToValidate="txtPasswort1" ErrorMessage="Passwort fehlt" Display="None" Enabled="false" />
<asp:RequiredFieldValidator ID="RV9" runat="server" ControlToValidate="txtUserEmail" ErrorMessage="E-Mail-Adresse des Benutzers fehlt" Display="None" Enabled="false" />
<asp:RegularExpressionValidator ID="Eegex1" runat="server" ControlToValidate="txtEmail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="E-Mail-Adresse ungültig" Display="None" />
<asp:RegularExpressionValidator ID="Regex2" runat="server" ControlToValidate="txtPLZ" ValidationExpression="\d{4,5}" ErrorMessage="PLZ ungültig" Display="None" />
<asp:RegularExpressionValidator ID="Regex3" runat="server" ControlToValidate="txtPasswort1" ValidationExpression=".{6,}" ErrorMessage="Das Passwort braucht mindestens 6 Zeichen." Display="None" />
<asp:CustomValidator ID="CV1" runat="server" ControlToValidate="txtUsername" ErrorMessage="Der Benutzername ist schon vergeben." Display="None" />
<asp:RegularExpressionValidator ID="CV3" runat="server" ControlToValidate="txtUserEmail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="E-Mail-Adresse des Benutzers ungültig" Display="None" />
<asp:RegularExpressionValidator ID="RegexTel" runat="server" ControlToValidate="txtTelefon" ValidationExpression="[0-9 +()/-]{6,20}" ErrorMessage="Telefonnummer ungültig" Display="None" />
<asp:Panel ID="MainPanel" runat="server" CssClass="box">
  <p>Firma<br /><telerik:RadTextBox ID="txtNameZ1" runat="server" Width="300px" /></p>
  <p>Telefon<br /><telerik:RadTextBox ID="txtTelefon" runat="server" /></p>
  <p>Natel<br /><telerik:RadTextBox ID="txtNatel" runat="server" /></p>
  <p>Firma, Zusatz<br /><telerik:RadTextBox ID="txtNameZ2" runat="server" Width="300px" /></p>
  <p>Telefax<br /><telerik:RadTextBox ID="txtTelefax" runat="server" /></p>
  <p><asp:Label ID="Label3" runat="server" Text="Anrede" /><br />
    <telerik:RadComboBox ID="txtAnredea" runat="server">
      <Items>
        <telerik:RadComboBoxItem Text="Frau" Value="Frau" />
        <telerik:RadComboBoxItem Text="Herr" Value="Herr" />
      </Items>
    </telerik:RadComboBox></p>
  <p>Internet<br /><telerik:RadTextBox ID="txtInternet" runat="server" /></p>
  <p>Name<br /><telerik:RadTextBox ID="txtname" runat="server" /></p>
  <p>E-Mail-Adresse<br /><telerik:RadTextBox ID="txtEmail" runat="server" /></p>
  <p>Vorname<br /><telerik:RadTextBox ID="txtVorname" runat="server" /></p>
  <p><asp:Label ID="Label4" runat="server" Text="Bemerkung zur Ausbildung" /><br /><telerik:RadTextBox ID="txtAusbildungBemerkung" runat="server" TextMode="MultiLine" /></p>
  <p>Strasse<br /><telerik:RadTextBox ID="txtStrasse" runat="server" /></p>
  <p>PLZ / Ort<br /><telerik:RadTextBox ID="txtPLZ" runat="server" Width="60px" /> <telerik:RadTextBox ID="txtOrt" runat="server" /></p>
  <p><asp:Label ID="Label7" runat="server" Text="Bemerkung" /><asp:Label ID="Label6" runat="server" Text=":" /><br /><telerik:RadTextBox ID="txtBemerkung" runat="server" TextMode="MultiLine" /></p>
  <p><asp:Label ID="Label5" runat="server" Text="Ausbildungsstandort" /><br /><telerik:RadTextBox ID="txtAusbildungsstandort" runat="server" /></p>
  <p><asp:Label ID="Label1" runat="server" Text="Benutzername" Visible="false" /><asp:Label ID="Label8" runat="server" /><br /><telerik:RadTextBox ID="txtUsername" runat="server" /></p>
  <p><telerik:RadCaptcha ID="RadCaptcha1" runat="server" ErrorMessage="Der Sicherheitscode ist falsch." /></p>
  <p>E-Mail-Adresse des Benutzers<br /><telerik:RadTextBox ID="txtUserEmail" runat="server" /></p>
  <p><asp:Label ID="lblCaptcha" runat="server" Text="Bitte den Sicherheitscode eingeben." /></p>
  <p>Passwort<br /><telerik:RadTextBox ID="txtPasswort1" runat="server" TextMode="Password" /></p>
  <p><asp:Label ID="Label2" runat="server" Text="Passwort wiederholen" Visible="false" /><br /><telerik:RadTextBox ID="txtPasswort2" runat="server" TextMode="Password" />
    <asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtPasswort2" ControlToCompare="txtPasswort1" ErrorMessage="Die Passwörter stimmen nicht überein." Display="None" /></p>
  <p><telerik:RadButton ID="btnSave" runat="server" Text="Speichern und weiter" />
     <telerik:RadButton ID="btnRegister" runat="server" Text="Registrieren" Visible="false" /></p>
</asp:Panel>
