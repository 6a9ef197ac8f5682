<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Dialogbox" %>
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
    function GetRadWindow() {
      if (window.radWindow) return window.radWindow;
      if (window.frameElement && window.frameElement.radWindow) return window.frameElement.radWindow;
      return null;
    }
    function CloseDialog() { var w = GetRadWindow(); if (w) w.close(); else window.close(); }
  </script>
  <p><asp:Image ID="Image1" runat="server" ImageUrl="~/Bilder/info.png" AlternateText="" />
     <asp:Label ID="Label1" runat="server" /></p>
  <p><telerik:RadButton ID="RadButton1" runat="server" Text="OK" AutoPostBack="false" OnClientClicked="CloseDialog" /></p>
</form>
</body>
</html>
