<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Userverwaltung" %>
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
    <h2>Benutzer</h2>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticInserts="True" AllowAutomaticUpdates="True" AllowAutomaticDeletes="True"
        AllowPaging="True" PageSize="30" AllowSorting="True">
      <MasterTableView DataKeyNames="Eintragnr" CommandItemDisplay="Top" EditMode="EditForms">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="Eintragnr" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Username" HeaderText="Benutzername" />
          <telerik:GridBoundColumn DataField="Passwort" HeaderText="Passwort" />
          <telerik:GridBoundColumn DataField="EMail" HeaderText="E-Mail" />
          <telerik:GridDropDownColumn DataField="UserType" HeaderText="Typ" DataSourceID="SqlDataSource2"
              ListValueField="UserType" ListTextField="Bezeichnung" ColumnEditorID="DropUserType" />
          <telerik:GridNumericColumn DataField="Firmanr" HeaderText="Firma" DefaultInsertValue="0" />
          <telerik:GridNumericColumn DataField="Lehrernr" HeaderText="Lehrer" DefaultInsertValue="0" />
          <telerik:GridCheckBoxColumn DataField="Provisorisch" HeaderText="Provisorisch" DefaultInsertValue="False" />
          <telerik:GridCheckBoxColumn DataField="Aktiv" HeaderText="Aktiv" DefaultInsertValue="True" />
          <telerik:GridButtonColumn CommandName="Delete" Text="Löschen" ConfirmText="Benutzer löschen?" UniqueName="DeleteColumn" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
    <telerik:GridDropDownListColumnEditor ID="DropUserType" runat="server" />
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT Eintragnr, Username, Passwort, EMail, UserType, Firmanr, Lehrernr, Provisorisch, Aktiv FROM Web_User ORDER BY Username"
      InsertCommand="INSERT INTO Web_User (Username, Passwort, EMail, UserType, Firmanr, Lehrernr, Provisorisch, Aktiv, VerifyString) VALUES (@Username, @Passwort, @EMail, @UserType, @Firmanr, @Lehrernr, @Provisorisch, @Aktiv, '')"
      UpdateCommand="UPDATE Web_User SET Username = @Username, Passwort = @Passwort, EMail = @EMail, UserType = @UserType, Firmanr = @Firmanr, Lehrernr = @Lehrernr, Provisorisch = @Provisorisch, Aktiv = @Aktiv, Mutiert_am = getdate() WHERE Eintragnr = @Eintragnr"
      DeleteCommand="DELETE FROM Web_User WHERE Eintragnr = @Eintragnr">
    <InsertParameters>
      <asp:Parameter Name="Username" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Passwort" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="EMail" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="UserType" Type="Int32" />
      <asp:Parameter Name="Firmanr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Lehrernr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Provisorisch" Type="Boolean" DefaultValue="False" />
      <asp:Parameter Name="Aktiv" Type="Boolean" DefaultValue="True" />
    </InsertParameters>
    <UpdateParameters>
      <asp:Parameter Name="Username" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Passwort" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="EMail" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="UserType" Type="Int32" />
      <asp:Parameter Name="Firmanr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Lehrernr" Type="Int32" DefaultValue="0" />
      <asp:Parameter Name="Provisorisch" Type="Boolean" />
      <asp:Parameter Name="Aktiv" Type="Boolean" />
      <asp:Parameter Name="Eintragnr" Type="Int32" />
    </UpdateParameters>
    <DeleteParameters>
      <asp:Parameter Name="Eintragnr" Type="Int32" />
    </DeleteParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT UserType, Bezeichnung FROM UserTyp ORDER BY UserType" />
</form>
</body>
</html>
