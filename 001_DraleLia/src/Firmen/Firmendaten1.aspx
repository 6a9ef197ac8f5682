<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Firmendaten1" %>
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
    <telerik:RadTabStrip ID="RadTabStrip1" runat="server" MultiPageID="RadMultiPage1" SelectedIndex="0">
      <Tabs>
        <telerik:RadTab Text="Firmendaten" />
        <telerik:RadTab Text="Ansprechpartner" />
        <telerik:RadTab Text="Angebot" />
      </Tabs>
    </telerik:RadTabStrip>
    <telerik:RadMultiPage ID="RadMultiPage1" runat="server" SelectedIndex="0">
      <telerik:RadPageView ID="RadPageView1" runat="server" />
      <telerik:RadPageView ID="RadPageView2" runat="server" />
      <telerik:RadPageView ID="RadPageView3" runat="server" />
    </telerik:RadMultiPage>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
