<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Firmenaktualisierung" %>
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
  <div class="content">
    <p><asp:Label ID="Label2" runat="server" /></p>
    <p><telerik:RadButton ID="RadButton1" runat="server" Text="Firmeneintrag bestätigen" /></p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
