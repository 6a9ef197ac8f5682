<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Mailtexte" %>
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
    <h2>Mailtexte</h2>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticUpdates="True">
      <MasterTableView DataKeyNames="NrEintrag" EditMode="EditForms">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="NrEintrag" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Bezeichnung" HeaderText="Bezeichnung" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Betreff" HeaderText="Betreff" ColumnEditorID="Editbetreff" />
          <telerik:GridBoundColumn DataField="Inhalt" HeaderText="Inhalt" ColumnEditorID="EditInhalt" HtmlEncode="False" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
    <telerik:GridTextBoxColumnEditor ID="Editbetreff" runat="server" TextBoxStyle-Width="500px" />
    <telerik:GridTextBoxColumnEditor ID="EditInhalt" runat="server" TextBoxMode="MultiLine" TextBoxStyle-Width="600px" TextBoxStyle-Height="200px" />
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT NrEintrag, Bezeichnung, Betreff, Inhalt FROM Web_MailTexte ORDER BY NrEintrag"
      UpdateCommand="UPDATE Web_MailTexte SET Betreff = @Betreff, Inhalt = @Inhalt WHERE NrEintrag = @NrEintrag">
    <UpdateParameters>
      <asp:Parameter Name="Betreff" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="Inhalt" Type="String" ConvertEmptyStringToNull="False" />
      <asp:Parameter Name="NrEintrag" Type="Int32" />
    </UpdateParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
