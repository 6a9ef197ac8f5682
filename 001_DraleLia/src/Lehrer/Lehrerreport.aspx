<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Lehrerreport" %>
<%@ Register Assembly="FastReport" Namespace="FastReport.Web" TagPrefix="cc1" %>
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
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <asp:Panel ID="Panel1" runat="server">
      <h2>Klassenreport</h2>
      <cc1:WebReport ID="WebReport1" runat="server" Visible="false" Width="100%" />
      <p><telerik:RadButton ID="RadButton1" runat="server" Text="Zurück zu den Schülern" CausesValidation="false" /></p>
    </asp:Panel>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="sp_lehrerdaten" SelectCommandType="StoredProcedure">
    <SelectParameters>
      <asp:SessionParameter Name="nr" SessionField="Lehrer" Type="Int32" />
    </SelectParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
