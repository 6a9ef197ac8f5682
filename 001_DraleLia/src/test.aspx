<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.test" %>
<!DOCTYPE html>
<html>
<head>
  <title>Test</title>
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
  <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Dialog öffnen" />
</form>
</body>
</html>
