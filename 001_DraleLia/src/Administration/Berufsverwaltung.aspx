<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Berufsverwaltung" %>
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
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Berufe</h2>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticInserts="True" AllowAutomaticUpdates="True" AllowPaging="True" PageSize="30" AllowSorting="True">
      <MasterTableView DataKeyNames="Berufnr" CommandItemDisplay="Top" EditMode="EditForms">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="Berufnr" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Bezeichnung" HeaderText="Bezeichnung" ColumnEditorID="EditBezeichnung" />
          <telerik:GridDropDownColumn DataField="KlasseNr" HeaderText="Stufe" DataSourceID="SqlDataSource2"
              ListValueField="StufeNr" ListTextField="Bezeichnung" ColumnEditorID="DropKlasse" />
          <telerik:GridNumericColumn DataField="Lehrjahre" HeaderText="Lehrjahre" ColumnEditorID="EditLehrjahre" DefaultInsertValue="3" />
          <telerik:GridBoundColumn DataField="Bemerkung" HeaderText="Bemerkung" ColumnEditorID="EditBemerkung" />
          <telerik:GridBoundColumn DataField="Anmerkung" HeaderText="Anmerkung" ColumnEditorID="EditAnmerkung" />
          <telerik:GridCheckBoxColumn DataField="Aktiv" HeaderText="Aktiv" DefaultInsertValue="True" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
    <telerik:GridDropDownListColumnEditor ID="DropKlasse" runat="server" />
    <telerik:GridTextBoxColumnEditor ID="EditBezeichnung" runat="server" TextBoxStyle-Width="300px" />
    <telerik:GridNumericColumnEditor ID="EditLehrjahre" runat="server" />
    <telerik:GridTextBoxColumnEditor ID="EditBemerkung" runat="server" TextBoxMode="MultiLine" TextBoxStyle-Width="300px" />
    <telerik:GridTextBoxColumnEditor ID="EditAnmerkung" runat="server" TextBoxMode="MultiLine" TextBoxStyle-Width="300px" />
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT Berufnr, Bezeichnung, KlasseNr, Lehrjahre, Bemerkung, Anmerkung, Aktiv FROM Beruf ORDER BY Bezeichnung"
      InsertCommand="INSERT INTO Beruf (Bezeichnung, KlasseNr, Lehrjahre, Bemerkung, Anmerkung, Aktiv) VALUES (@Bezeichnung, @KlasseNr, @Lehrjahre, @Bemerkung, @Anmerkung, @Aktiv)"
      UpdateCommand="UPDATE Beruf SET Bezeichnung = @Bezeichnung, KlasseNr = @KlasseNr, Lehrjahre = @Lehrjahre, Bemerkung = @Bemerkung, Anmerkung = @Anmerkung, Aktiv = @Aktiv, Mutiert_am = getdate() WHERE Berufnr = @Berufnr">
    <InsertParameters>
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="KlasseNr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Lehrjahre" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Bemerkung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Anmerkung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Aktiv" Type="Boolean" DefaultValue="True" />
    </InsertParameters>
    <UpdateParameters>
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="KlasseNr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Lehrjahre" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Bemerkung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Anmerkung" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Aktiv" Type="Boolean" />
      <asp:Parameter Name="Berufnr" Type="Int32" />
    </UpdateParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT StufeNr, Bezeichnung FROM Stufe ORDER BY StufeNr" />
</form>
</body>
</html>
