<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.SQLQuery" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <div class="content">
    <h2>SQL-Abfrage</h2>
    <p><telerik:RadTextBox ID="RadTextBox1" runat="server" TextMode="MultiLine" Width="800px" Height="120px" /></p>
    <p><telerik:RadButton ID="RadButton1" runat="server" Text="Ausführen" />
       <asp:Label ID="Label1" runat="server" CssClass="error" /></p>
    <telerik:RadGrid ID="RadGrid1" runat="server" AutoGenerateColumns="True" />
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
