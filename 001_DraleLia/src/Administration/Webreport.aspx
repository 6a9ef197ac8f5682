<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Webreport" %>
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
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <table>
      <tr>
        <td style="vertical-align:top">
          <telerik:RadTreeView ID="RadTreeView1" runat="server" DataSourceID="SqlDataSource1"
              DataFieldID="id" DataFieldParentID="ParentId" DataTextField="Bezeichnung" DataValueField="id" />
        </td>
        <td style="vertical-align:top">
          <cc1:WebReport ID="WebReport1" runat="server" Width="800px" Height="600px" />
        </td>
      </tr>
    </table>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT id, CASE WHEN ParentId = 0 THEN NULL ELSE ParentId END AS ParentId, Bezeichnung FROM Web_Report WHERE Aktiv = 1 ORDER BY ParentId, id" />
</form>
</body>
</html>
