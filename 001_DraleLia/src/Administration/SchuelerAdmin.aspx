<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.SchuelerAdmin" %>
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
      // Right click on a free place: remember its row and the selected wish, then show the menu.
      function FreiePlaetzeRowContextMenu(sender, eventArgs) {
        document.getElementById("radGridClickedRowIndex").value = eventArgs.get_itemIndexHierarchical();
        var wishes = $find("RadGridSchuelerberuf").get_masterTableView().get_selectedItems();
        if (wishes.length > 0) document.getElementById("SchuelerBeruf").value = wishes[0].get_itemIndexHierarchical();
        $find("RadMenu1").show(eventArgs.get_domEvent());
      }
    </script>
  </telerik:RadCodeBlock>
  <input type="hidden" id="radGridClickedRowIndex" name="radGridClickedRowIndex" />
  <input type="hidden" id="SchuelerBeruf" name="SchuelerBeruf" />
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
        Lehrperson <telerik:RadTextBox ID="RadTextBox1" runat="server" ReadOnly="true" /></p>
      <p>Schüler suchen<br />
        <telerik:RadComboBox ID="RadComboBox2" runat="server" DataSourceID="SqlDataSource4" DataTextField="Schuelername"
            DataValueField="Schuelernr" AutoPostBack="true" Width="300px" /></p>
      <p>Schüler<br />
        <telerik:RadListBox ID="RadListBox1" runat="server" DataSourceID="SqlDataSource2" DataTextField="Schuelername"
            DataValueField="Schuelernr" AutoPostBack="true" Height="300px" Width="250px" /></p>
      <p><asp:CheckBox ID="chkAlleSchuler" runat="server" Text="Alle Schüler anzeigen" AutoPostBack="true" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server" CssClass="box">
      <h2>Schüler</h2>
      <p>Name<br /><telerik:RadTextBox ID="txtname" runat="server" /></p>
      <p>Klasse<br /><telerik:RadComboBox ID="cbklasse" runat="server" DataSourceID="SqlDataSource1" DataTextField="Bezeichnung" DataValueField="KlasseNr" /></p>
      <p><telerik:RadButton ID="btnneuerschueler" runat="server" Text="Neuer Schüler" /></p>
      <p>Vorname<br /><telerik:RadTextBox ID="txtvorname" runat="server" /></p>
      <p>Schulstufe<br />
        <telerik:RadComboBox ID="cbKlassentyp" runat="server">
          <Items>
            <telerik:RadComboBoxItem Value="1" Text="Bezirksschule" />
            <telerik:RadComboBoxItem Value="2" Text="Sekundarschule" />
            <telerik:RadComboBoxItem Value="3" Text="Realschule" />
          </Items>
        </telerik:RadComboBox></p>
      <p>Bemerkung<br /><telerik:RadTextBox ID="txtBemerkung" runat="server" TextMode="MultiLine" /></p>
      <p><asp:CheckBox ID="chkaktiv" runat="server" Text="Aktiv" Checked="true" /></p>
      <p><telerik:RadButton ID="RadButton1" runat="server" Text="Speichern" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel3" runat="server" CssClass="box">
      <h2>Berufswünsche</h2>
      <p><asp:Label ID="Label1" runat="server" Text="Beruf" /><br />
        <telerik:RadComboBox ID="cbBeruf" runat="server" DataSourceID="SqlDataSource3" DataTextField="Bezeichnung"
            DataValueField="Berufnr" AutoPostBack="true" Width="300px" /></p>
      <p><asp:Label ID="Label2" runat="server" Text="oder Berufsnummer" /><br />
        <telerik:RadTextBox ID="txtBerufnr" runat="server" Width="60px" />
        <telerik:RadButton ID="btnInsertBeruf" runat="server" Text="Beruf hinzufügen" /></p>
    </asp:Panel>
    <asp:Panel ID="Panel4" runat="server" CssClass="box">
      <telerik:RadGrid ID="RadGridSchuelerberuf" runat="server" DataSourceID="SqlDataSource5" AutoGenerateColumns="false"
          AllowAutomaticUpdates="true" AllowAutomaticDeletes="true">
        <MasterTableView DataKeyNames="SchuelerBerufNr,Berufnr" EditMode="InPlace">
          <Columns>
            <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
            <telerik:GridNumericColumn UniqueName="Prioritaet" DataField="Prioritaet" HeaderText="Priorität" />
            <telerik:GridBoundColumn UniqueName="Berufnr" DataField="Berufnr" HeaderText="Nr." ReadOnly="true" />
            <telerik:GridBoundColumn UniqueName="Beruf" DataField="Beruf" HeaderText="Beruf" ReadOnly="true" />
            <telerik:GridButtonColumn UniqueName="DeleteColumn" CommandName="Delete" Text="Löschen" ConfirmText="Berufswunsch löschen?" />
          </Columns>
        </MasterTableView>
        <ClientSettings EnablePostBackOnRowClick="true">
          <Selecting AllowRowSelect="true" />
        </ClientSettings>
      </telerik:RadGrid>
    </asp:Panel>
    <asp:Panel ID="Panel5" runat="server" CssClass="box">
      <h2>Zuteilungen des Schülers</h2>
      <telerik:RadGrid ID="RadGridZuteilung" runat="server" DataSourceID="SqlDataSourceZuteilung" AutoGenerateColumns="false"
          AllowAutomaticDeletes="true">
        <MasterTableView DataKeyNames="ZuteilungNr">
          <Columns>
            <telerik:GridBoundColumn DataField="Beruf" HeaderText="Beruf" />
            <telerik:GridBoundColumn DataField="Firma" HeaderText="Firma" />
            <telerik:GridBoundColumn DataField="Zeit" HeaderText="Zeit" />
            <telerik:GridButtonColumn UniqueName="DeleteColumn" CommandName="Delete" Text="Entfernen" ConfirmText="Zuteilung entfernen?" />
          </Columns>
        </MasterTableView>
      </telerik:RadGrid>
      <h2>Vergebene Plätze des Berufs</h2>
      <telerik:RadGrid ID="RadGridZugeteilt" runat="server" DataSourceID="SQLDatasourceVergeben" AutoGenerateColumns="false">
        <MasterTableView>
          <Columns>
            <telerik:GridBoundColumn DataField="Schueler_Name" HeaderText="Schüler" />
            <telerik:GridBoundColumn DataField="Prioritaet" HeaderText="Priorität" />
            <telerik:GridBoundColumn DataField="Firma" HeaderText="Firma" />
            <telerik:GridBoundColumn DataField="Zeit" HeaderText="Zeit" />
          </Columns>
        </MasterTableView>
      </telerik:RadGrid>
      <h2>Freie Plätze des Berufs (Rechtsklick: zuteilen)</h2>
      <telerik:RadGrid ID="RadGridFreiePlaetze" runat="server" DataSourceID="SqlDataSourceFreiePlaetze" AutoGenerateColumns="false">
        <MasterTableView DataKeyNames="FirmaBerufNr">
          <Columns>
            <telerik:GridBoundColumn DataField="NameZ1" HeaderText="Firma" />
            <telerik:GridBoundColumn DataField="Bezeichnung" HeaderText="Zeit" />
            <telerik:GridBoundColumn DataField="Ansprechpartner" HeaderText="Ansprechpartner" />
            <telerik:GridBoundColumn DataField="Stufe" HeaderText="Bis Stufe" />
            <telerik:GridBoundColumn DataField="Anzahl" HeaderText="Frei" />
          </Columns>
        </MasterTableView>
        <ClientSettings>
          <ClientEvents OnRowContextMenu="FreiePlaetzeRowContextMenu" />
        </ClientSettings>
      </telerik:RadGrid>
      <telerik:RadContextMenu ID="RadMenu1" runat="server">
        <Items>
          <telerik:RadMenuItem Text="Zuteilen" />
        </Items>
      </telerik:RadContextMenu>
    </asp:Panel>
  </div>
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT [KlasseNr], [Bezeichnung] FROM [Klasse] WHERE aktiv=1" />
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="select Schuelernr, name+' '+vorname as Schuelername from schueler where aktiv=1 and klassenr=@klassenr order by name, vorname">
    <SelectParameters>
      <asp:ControlParameter Name="klassenr" ControlID="RadComboBox1" PropertyName="SelectedValue" Type="Int32" />
    </SelectParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource3" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT Berufnr, Bezeichnung FROM Beruf WHERE Aktiv = 1 ORDER BY Bezeichnung" />
  <asp:SqlDataSource ID="SqlDataSource4" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT s.Schuelernr, s.Name + ' ' + s.Vorname + ' (' + k.Bezeichnung + ')' AS Schuelername FROM Schueler s LEFT JOIN Klasse k ON k.KlasseNr = s.KlasseNr WHERE s.Aktiv = 1 ORDER BY s.Name, s.Vorname" />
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
  <asp:SqlDataSource ID="SqlDataSourceZuteilung" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT z.ZuteilungNr, b.Bezeichnung AS Beruf, f.NameZ1 AS Firma, ze.Bezeichnung AS Zeit FROM Zuteilung z INNER JOIN SchuelerBeruf sb ON sb.SchuelerBerufNr = z.SchuelerBerufNr INNER JOIN FirmaBeruf fb ON fb.FirmaBerufNr = z.FirmaBerufNr INNER JOIN Firma f ON f.FirmaNr = fb.FirmaNr LEFT JOIN Beruf b ON b.Berufnr = fb.Berufnr LEFT JOIN Zeiten ze ON ze.ZeitNr = fb.ZeitNr WHERE z.Aktiv = 1 AND sb.Schuelernr = @Schuelernr ORDER BY ze.Reihenfolge"
      DeleteCommand="DELETE FROM Zuteilung WHERE ZuteilungNr = @ZuteilungNr">
    <SelectParameters>
      <asp:ControlParameter Name="Schuelernr" ControlID="RadListBox1" PropertyName="SelectedValue" Type="Int32" />
    </SelectParameters>
    <DeleteParameters>
      <asp:Parameter Name="ZuteilungNr" Type="Int32" />
    </DeleteParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SQLDatasourceVergeben" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT s.Name + ' ' + s.Vorname AS Schueler_Name, sb.Prioritaet, f.NameZ1 AS Firma, ze.Bezeichnung AS Zeit FROM Zuteilung z INNER JOIN SchuelerBeruf sb ON sb.SchuelerBerufNr = z.SchuelerBerufNr INNER JOIN Schueler s ON s.SchuelerNr = sb.SchuelerNr INNER JOIN FirmaBeruf fb ON fb.FirmaBerufNr = z.FirmaBerufNr INNER JOIN Firma f ON f.FirmaNr = fb.FirmaNr LEFT JOIN Zeiten ze ON ze.ZeitNr = fb.ZeitNr WHERE z.Aktiv = 1 AND sb.Aktiv = 1 AND fb.Berufnr = @Berufnr ORDER BY f.NameZ1, ze.Reihenfolge">
    <SelectParameters>
      <asp:SessionParameter Name="Berufnr" SessionField="Berufnr" Type="Int32" />
    </SelectParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSourceFreiePlaetze" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT fb.FirmaBerufNr, f.FirmaNr, f.NameZ1, fb.ZeitNr, ze.Bezeichnung, st.Bezeichnung AS Stufe, ap.Name + ' ' + ap.Vorname AS Ansprechpartner, fb.Anzahl - (SELECT COUNT(*) FROM Zuteilung z WHERE z.Aktiv = 1 AND z.FirmaBerufNr = fb.FirmaBerufNr) AS Anzahl FROM FirmaBeruf fb INNER JOIN Firma f ON f.FirmaNr = fb.FirmaNr LEFT JOIN Zeiten ze ON ze.ZeitNr = fb.ZeitNr LEFT JOIN Stufe st ON st.StufeNr = fb.KlasseNr LEFT JOIN Ansprechpartner ap ON ap.AnsprechpartnerNr = fb.AnsprechpartnerNr WHERE fb.Aktiv = 1 AND f.Aktiv = 1 AND fb.Berufnr = @Berufnr AND fb.Anzahl > (SELECT COUNT(*) FROM Zuteilung z WHERE z.Aktiv = 1 AND z.FirmaBerufNr = fb.FirmaBerufNr) ORDER BY f.NameZ1, ze.Reihenfolge">
    <SelectParameters>
      <asp:SessionParameter Name="Berufnr" SessionField="Berufnr" Type="Int32" />
    </SelectParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
