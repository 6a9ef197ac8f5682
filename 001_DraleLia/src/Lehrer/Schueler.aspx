<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Schueler" %>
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
      function alertCallBackFnError(arg) { }
      // "Schüler wirklich löschen?": OK deletes.
      function ConfirmCallBackFn(arg) {
        if (arg) $find("RadAjaxManager1").ajaxRequest("ok");
      }
      // The name was changed: OK enters a new pupil, Cancel saves the changes.
      function ConfirmCallBackFn1(arg) {
        $find("RadAjaxManager1").ajaxRequest(arg ? "neu" : "save");
      }
    </script>
  </telerik:RadCodeBlock>
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
  <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
  <telerik:RadWindow ID="RadWindow1" runat="server" />
  <uc:Header ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <asp:Panel ID="Panel1" runat="server" CssClass="box">
      <p>Klasse<br />
        <telerik:RadComboBox ID="RadComboBox1" runat="server" DataSourceID="SqlDataSource1" DataTextField="Bezeichnung"
            DataValueField="KlasseNr" AutoPostBack="true" />
        <asp:Label ID="lblklassestatus" runat="server" /></p>
      <p>Schüler<br />
        <telerik:RadListBox ID="RadListBox1" runat="server" DataSourceID="SqlDataSource2" DataTextField="Schuelername"
            DataValueField="Schuelernr" AutoPostBack="true" Height="300px" Width="250px" /></p>
      <p><asp:CheckBox ID="chkAlleSchuler" runat="server" Text="Alle Schüler anzeigen" AutoPostBack="true" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server" CssClass="box">
      <h2>Schüler</h2>
      <p>Name<br /><telerik:RadTextBox ID="txtname" runat="server" /></p>
      <p>Klasse<br /><telerik:RadComboBox ID="cbklasse" runat="server" DataSourceID="SqlDataSource1" DataTextField="Bezeichnung" DataValueField="KlasseNr" /></p>
      <p><telerik:RadButton ID="RadButton3" runat="server" Text="Schüler löschen" />
         <telerik:RadButton ID="btnneuerschueler" runat="server" Text="Neuer Schüler" /></p>
      <p>Vorname<br /><telerik:RadTextBox ID="txtvorname" runat="server" /></p>
      <p>Schulstufe<br /><telerik:RadComboBox ID="cbKlassentyp" runat="server" DataSourceID="SqlDataSource3" DataTextField="Bezeichnung" DataValueField="StufeNr" /></p>
      <p>Bemerkung<br /><telerik:RadTextBox ID="txtBemerkung" runat="server" Width="300px" /></p>
      <p><asp:CheckBox ID="chkaktiv" runat="server" Text="Aktiv" Checked="true" /></p>
      <p><telerik:RadButton ID="RadButton1" runat="server" Text="Speichern" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel3" runat="server" CssClass="box">
      <h2>Berufswünsche</h2>
      <p><asp:Label ID="Label1" runat="server" Text="Beruf" /><br />
        <telerik:RadComboBox ID="cbBeruf" runat="server" DataSourceID="SqlDataSource4" DataTextField="Bezeichnung"
            DataValueField="Berufnr" AutoPostBack="true" Width="300px" /></p>
      <p><asp:Label ID="Label2" runat="server" Text="oder Berufsnummer" /><br />
        <telerik:RadTextBox ID="txtBerufnr" runat="server" Width="60px" />
        <telerik:RadButton ID="btnInsertBeruf" runat="server" Text="Beruf hinzufügen" /></p>
      <p><asp:Label ID="lblschuelerstatus" runat="server" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel4" runat="server" CssClass="box">
      <telerik:RadGrid ID="RadGridSchuelerberuf" runat="server" DataSourceID="SqlDataSource5" AutoGenerateColumns="false"
          AllowAutomaticUpdates="true" AllowAutomaticDeletes="true">
        <MasterTableView DataKeyNames="SchuelerBerufNr" EditMode="InPlace">
          <Columns>
            <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
            <telerik:GridNumericColumn UniqueName="Prioritaet" DataField="Prioritaet" HeaderText="Priorität" />
            <telerik:GridBoundColumn UniqueName="Berufnr" DataField="Berufnr" HeaderText="Nr." ReadOnly="true" />
            <telerik:GridBoundColumn UniqueName="Beruf" DataField="Beruf" HeaderText="Beruf" ReadOnly="true" />
            <telerik:GridButtonColumn UniqueName="DeleteColumn" CommandName="Delete" Text="Löschen" ConfirmText="Berufswunsch löschen?" />
          </Columns>
        </MasterTableView>
      </telerik:RadGrid>
    </asp:Panel>
    <p><telerik:RadButton ID="RadButton2" runat="server" Text="Zurück zu den Stammdaten" CausesValidation="false" />
       <telerik:RadButton ID="RadButton4" runat="server" Text="Klassenreport" CausesValidation="false" /></p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT KlasseNr, Bezeichnung FROM Klasse WHERE Aktiv = 1 AND LehrerNr = @LehrerNr ORDER BY Bezeichnung">
    <SelectParameters>
      <asp:SessionParameter Name="LehrerNr" SessionField="Lehrer" Type="Int32" />
    </SelectParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="select Schuelernr, name+' '+vorname as Schuelername from schueler where aktiv=1 and klassenr=@klassenr order by name, vorname">
    <SelectParameters>
      <asp:ControlParameter Name="klassenr" ControlID="RadComboBox1" PropertyName="SelectedValue" Type="Int32" />
    </SelectParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource3" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT StufeNr, Bezeichnung FROM Stufe ORDER BY StufeNr" />
  <asp:SqlDataSource ID="SqlDataSource4" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT Berufnr, Bezeichnung FROM Beruf WHERE Aktiv = 1 ORDER BY Bezeichnung" />
  <asp:SqlDataSource ID="SqlDataSource5" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT sb.SchuelerBerufNr, sb.Prioritaet, sb.Berufnr, b.Bezeichnung AS Beruf FROM SchuelerBeruf sb INNER JOIN Beruf b ON b.Berufnr = sb.Berufnr WHERE sb.Aktiv = 1 AND sb.Schuelernr = @Schuelernr ORDER BY sb.Prioritaet"
      UpdateCommand="UPDATE SchuelerBeruf SET Prioritaet = @Prioritaet, Mutiert_am = getdate() WHERE SchuelerBerufNr = @SchuelerBerufNr"
      DeleteCommand="UPDATE SchuelerBeruf SET Aktiv = 0, Mutiert_am = getdate() WHERE SchuelerBerufNr = @SchuelerBerufNr">
    <SelectParameters>
      <asp:ControlParameter Name="Schuelernr" ControlID="RadListBox1" PropertyName="SelectedValue" Type="Int32" />
    </SelectParameters>
    <UpdateParameters>
      <asp:Parameter Name="Prioritaet" Type="Int32" />
      <asp:Parameter Name="SchuelerBerufNr" Type="Int32" />
    </UpdateParameters>
    <DeleteParameters>
      <asp:Parameter Name="SchuelerBerufNr" Type="Int32" />
    </DeleteParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
