<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.MailClient" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
    <script type="text/javascript">
      function alertCallBackFn(arg) { }
    </script>
  </telerik:RadCodeBlock>
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Mail an Firmen</h2>
    <table>
      <tr>
        <td style="vertical-align:top">
          <telerik:RadListBox ID="RadListBox1" runat="server" DataSourceID="SqlDataSource1"
              DataValueField="FirmaNr" DataTextField="NameZ1" AutoPostBack="True" Height="400px" Width="220px" />
        </td>
        <td style="vertical-align:top">
          <p>An<br /><telerik:RadTextBox ID="RadTextBox1" runat="server" Width="500px" /></p>
          <p>Betreff<br /><telerik:RadTextBox ID="RadTextBox2" runat="server" Width="500px" /></p>
          <RTE:Editor ID="Editor1" runat="server" Width="700px" Height="350px" />
          <p><telerik:RadButton ID="RadButton1" runat="server" Text="Senden" />
             <asp:Label ID="lblMessage" runat="server" /></p>
        </td>
      </tr>
    </table>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT FirmaNr, NameZ1 FROM Firma WHERE Aktiv = 1 ORDER BY NameZ1, FirmaNr" />
</form>
</body>
</html>
