<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.WebMenu" %>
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
    <h2>Menü</h2>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticInserts="True" AllowAutomaticUpdates="True" AllowAutomaticDeletes="True"
        AllowPaging="True" PageSize="50" AllowSorting="True">
      <MasterTableView DataKeyNames="MenuNr" CommandItemDisplay="Top" EditMode="EditForms">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="MenuNr" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Text" HeaderText="Text" />
          <telerik:GridBoundColumn DataField="Wert" HeaderText="Wert" />
          <telerik:GridBoundColumn DataField="ToolTip" HeaderText="Tooltip" />
          <telerik:GridBoundColumn DataField="NavigateUrl" HeaderText="URL" />
          <telerik:GridNumericColumn DataField="Parentnr" HeaderText="Übergeordnet" DefaultInsertValue="0" />
          <telerik:GridNumericColumn DataField="Menutype" HeaderText="Menütyp" DefaultInsertValue="9" />
          <telerik:GridNumericColumn DataField="Sort" HeaderText="Sortierung" DefaultInsertValue="0" />
          <telerik:GridCheckBoxColumn DataField="Aktiv" HeaderText="Aktiv" DefaultInsertValue="True" />
          <telerik:GridButtonColumn CommandName="Delete" Text="Löschen" ConfirmText="Menüeintrag löschen?" UniqueName="DeleteColumn" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT MenuNr, Text, Wert, ToolTip, NavigateUrl, Parentnr, Menutype, Sort, Aktiv FROM Web_Menu ORDER BY Menutype, Sort"
      InsertCommand="INSERT INTO Web_Menu (Text, Wert, ToolTip, NavigateUrl, Parentnr, Menutype, Sort, Aktiv) VALUES (@Text, @Wert, @ToolTip, @NavigateUrl, @Parentnr, @Menutype, @Sort, @Aktiv)"
      UpdateCommand="UPDATE Web_Menu SET Text = @Text, Wert = @Wert, ToolTip = @ToolTip, NavigateUrl = @NavigateUrl, Parentnr = @Parentnr, Menutype = @Menutype, Sort = @Sort, Aktiv = @Aktiv WHERE MenuNr = @MenuNr"
      DeleteCommand="DELETE FROM Web_Menu WHERE MenuNr = @MenuNr">
    <InsertParameters>
      <asp:Parameter Name="Text" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Wert" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="ToolTip" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="NavigateUrl" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Parentnr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Menutype" Type="Int32" DefaultValue="9" />
      <asp:Parameter Name="Sort" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Aktiv" Type="Boolean" DefaultValue="True" />
    </InsertParameters>
    <UpdateParameters>
      <asp:Parameter Name="Text" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Wert" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="ToolTip" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="NavigateUrl" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Parentnr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Menutype" Type="Int32" DefaultValue="9" />
      <asp:Parameter Name="Sort" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Aktiv" Type="Boolean" />
      <asp:Parameter Name="MenuNr" Type="Int32" />
    </UpdateParameters>
    <DeleteParameters>
      <asp:Parameter Name="MenuNr" Type="Int32" />
    </DeleteParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
