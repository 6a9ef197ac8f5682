<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Report_Definition" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="mainForm" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Reports definieren</h2>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticInserts="True" AllowAutomaticUpdates="True" AllowAutomaticDeletes="True">
      <MasterTableView DataKeyNames="id" CommandItemDisplay="Top" EditMode="EditForms">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="id" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridNumericColumn DataField="ParentId" HeaderText="Ordner" DefaultInsertValue="0" />
          <telerik:GridBoundColumn DataField="Bezeichnung" HeaderText="Bezeichnung" />
          <telerik:GridCheckBoxColumn DataField="Folder" HeaderText="Ordner?" DefaultInsertValue="False" />
          <telerik:GridBoundColumn DataField="SQLType" HeaderText="Typ (SQL/SP/Tabelle)" DefaultInsertValue="SQL" />
          <telerik:GridBoundColumn DataField="SQL" HeaderText="SQL" ColumnEditorID="EditSQL" />
          <telerik:GridBoundColumn DataField="Reportdatei" HeaderText="Reportdatei" />
          <telerik:GridDropDownColumn DataField="Dokumentnr" HeaderText="Dokument" DataSourceID="SqlDataSource2"
              ListValueField="EintragNr" ListTextField="Bezeichnung" ColumnEditorID="DropDokumentnr"
              EnableEmptyListItem="True" EmptyListItemText="(kein)" EmptyListItemValue="-1" />
          <telerik:GridCheckBoxColumn DataField="Aktiv" HeaderText="Aktiv" DefaultInsertValue="True" />
          <telerik:GridButtonColumn CommandName="Delete" Text="Löschen" ConfirmText="Report löschen?" UniqueName="DeleteColumn" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
    <telerik:GridTextBoxColumnEditor ID="EditSQL" runat="server" TextBoxMode="MultiLine" TextBoxStyle-Width="600px" TextBoxStyle-Height="120px" />
    <telerik:GridDropDownListColumnEditor ID="DropDokumentnr" runat="server" />
    <p>Reportdatei hochladen (nach Reporting/)<br />
      <asp:FileUpload ID="FileUpload1" runat="server" />
      <telerik:RadButton ID="btnUppload" runat="server" Text="Hochladen" /></p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT id, ParentId, Bezeichnung, Folder, SQLType, SQL, Reportdatei, Dokumentnr, Aktiv FROM Web_Report ORDER BY ParentId, id"
      InsertCommand="INSERT INTO Web_Report (ParentId, Bezeichnung, Folder, SQLType, SQL, Reportdatei, Dokumentnr, Aktiv) VALUES (@ParentId, @Bezeichnung, @Folder, @SQLType, @SQL, @Reportdatei, @Dokumentnr, @Aktiv)"
      UpdateCommand="UPDATE Web_Report SET ParentId = @ParentId, Bezeichnung = @Bezeichnung, Folder = @Folder, SQLType = @SQLType, SQL = @SQL, Reportdatei = @Reportdatei, Dokumentnr = @Dokumentnr, Aktiv = @Aktiv WHERE id = @id"
      DeleteCommand="DELETE FROM Web_Report WHERE id = @id">
    <InsertParameters>
      <asp:Parameter Name="ParentId" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Folder" Type="Boolean" DefaultValue="False" />
      <asp:Parameter Name="SQLType" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="SQL" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Reportdatei" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Dokumentnr" Type="Int32" DefaultValue="-1" />
      <asp:Parameter Name="Aktiv" Type="Boolean" DefaultValue="True" />
    </InsertParameters>
    <UpdateParameters>
      <asp:Parameter Name="ParentId" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Folder" Type="Boolean" DefaultValue="False" />
      <asp:Parameter Name="SQLType" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="SQL" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Reportdatei" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Dokumentnr" Type="Int32" DefaultValue="-1" />
      <asp:Parameter Name="Aktiv" Type="Boolean" />
      <asp:Parameter Name="id" Type="Int32" />
    </UpdateParameters>
    <DeleteParameters>
      <asp:Parameter Name="id" Type="Int32" />
    </DeleteParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT EintragNr, Bezeichnung FROM Web_Dokumenttexte WHERE Aktiv = 1 ORDER BY Bezeichnung" />
</form>
</body>
</html>
