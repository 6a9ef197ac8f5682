<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Optionen" %>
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
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Optionen</h2>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticUpdates="True">
      <MasterTableView DataKeyNames="OptionNr" EditMode="EditForms">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="OptionNr" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Bezeichnung" HeaderText="Bezeichnung" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Inhalt" HeaderText="Inhalt" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT OptionNr, Bezeichnung, Inhalt FROM Optionen ORDER BY OptionNr"
      UpdateCommand="UPDATE Optionen SET Inhalt = @Inhalt WHERE OptionNr = @OptionNr">
    <UpdateParameters>
      <asp:Parameter Name="Inhalt" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="OptionNr" Type="Int32" />
    </UpdateParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
