<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Schulhaus" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Schulhäuser</h2>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticInserts="True" AllowAutomaticUpdates="True">
      <MasterTableView DataKeyNames="Schulhausnr" CommandItemDisplay="Top" EditMode="InPlace">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="Schulhausnr" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Bezeichnung" HeaderText="Bezeichnung" />
          <telerik:GridCheckBoxColumn DataField="Aktiv" HeaderText="Aktiv" DefaultInsertValue="True" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT Schulhausnr, Bezeichnung, Aktiv FROM Schulhaus ORDER BY Bezeichnung"
      InsertCommand="INSERT INTO Schulhaus (Bezeichnung, Aktiv) VALUES (@Bezeichnung, @Aktiv)"
      UpdateCommand="UPDATE Schulhaus SET Bezeichnung = @Bezeichnung, Aktiv = @Aktiv WHERE Schulhausnr = @Schulhausnr">
    <InsertParameters>
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Aktiv" Type="Boolean" DefaultValue="True" />
    </InsertParameters>
    <UpdateParameters>
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Aktiv" Type="Boolean" />
      <asp:Parameter Name="Schulhausnr" Type="Int32" />
    </UpdateParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
