<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Zuteilung" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <script type="text/javascript">
    function alertCallBackFnError(arg) { }
  </script>
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
  <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <asp:Panel ID="Panel1" runat="server" CssClass="box">
      <h2><asp:Label ID="Label2" runat="server" Text="Automatische Zuteilung" /></h2>
      <p><asp:Label ID="Label1" runat="server" Text="Die offenen Berufswünsche werden nach Priorität den freien Plätzen zugeteilt." /></p>
      <asp:RadioButtonList ID="RadioButtonList1" runat="server">
        <asp:ListItem Value="0" Text="Bisherige Zuteilungen behalten" />
        <asp:ListItem Value="1" Text="Alle Zuteilungen löschen und neu zuteilen" />
      </asp:RadioButtonList>
      <p><asp:Button ID="buttonSubmit" runat="server" Text="Zuteilung durchführen" /></p>
    </asp:Panel>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
