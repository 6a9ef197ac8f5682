<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.StyleSheetEditor" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Stylesheet (styles/site.css)</h2>
    <RTE:Editor ID="Editor1" runat="server" Width="800px" Height="450px" />
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
