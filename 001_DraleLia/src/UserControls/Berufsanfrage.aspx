<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Berufsanfrage" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
  <script type="text/javascript">
    function alertCallBackFn(arg) { }
    function alertCallBackFnError(arg) { }
  </script>
  <p>Berufsbezeichnung<br /><telerik:RadTextBox ID="RadTextBox1" runat="server" Width="300px" /></p>
  <p><telerik:RadButton ID="RadButton1" runat="server" Text="Anfrage senden" />
     <telerik:RadButton ID="RadButton2" runat="server" Text="Schliessen" OnClientClick="window.close(); return false;" /></p>
  <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
  <telerik:RadWindow ID="RadWindow1" runat="server" />
</form>
</body>
</html>
