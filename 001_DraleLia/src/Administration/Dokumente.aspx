<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Dokumente" %>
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
    <h2>Dokumente</h2>
    <p>Dokument<br />
      <telerik:RadComboBox ID="RadComboBox1" runat="server" DataSourceID="SqlDataSource1" DataTextField="Bezeichnung"
          DataValueField="EintragNr" AutoPostBack="True" Width="300px" /></p>
    <p>Neues Dokument<br />
      <telerik:RadTextBox ID="txtBezeichnung" runat="server" Width="300px" />
      <telerik:RadButton ID="btnNeu" runat="server" Text="Anlegen" /></p>
    <p>Titel<br /><telerik:RadTextBox ID="txtDokumenttitel" runat="server" Width="500px" /></p>
    <RTE:Editor ID="Editor1" runat="server" Width="800px" Height="450px" />
  </div>
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT EintragNr, Bezeichnung FROM Web_Dokumenttexte WHERE Aktiv = 1 ORDER BY EintragNr" />
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
