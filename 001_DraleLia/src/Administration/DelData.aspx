<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.DelData" %>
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
    <h2>Daten der letzten Runde löschen</h2>
    <div class="box">
      <p><asp:CheckBox ID="cbboxFirmen" runat="server" Text="Firmen (mit ihren Benutzern, Ansprechpartnern und Angeboten)" AutoPostBack="True" /></p>
      <p><asp:CheckBox ID="cbboxAnsprechpartner" runat="server" Text="Ansprechpartner (mit den Angeboten)" /></p>
      <p><asp:CheckBox ID="cbboxAngebot" runat="server" Text="Angebote" /></p>
      <p><asp:CheckBox ID="cbboxKlassen" runat="server" Text="Klassen" /></p>
      <p><asp:CheckBox ID="cbboxLehrer" runat="server" Text="Lehrpersonen (mit ihren Benutzern)" /></p>
      <p><asp:CheckBox ID="cbboxSchueler" runat="server" Text="Schüler (mit ihren Berufswünschen)" /></p>
      <p><asp:CheckBox ID="cbboxFirmenNotAktuell" runat="server" Text="Alle Firmen als nicht aktuell markieren" /></p>
      <p><asp:CheckBox ID="cbboxInaktieBerufsbilder" runat="server" Text="Angebote inaktiver Firmen löschen" /></p>
    </div>
    <p><telerik:RadButton ID="btnZusammenfassung" runat="server" Text="Ausführen" /></p>
    <p><asp:CheckBox ID="cbboxDel" runat="server" Text="Ich bestätige das Löschen" /></p>
    <p><asp:Label ID="Label1" runat="server" CssClass="error" /></p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
