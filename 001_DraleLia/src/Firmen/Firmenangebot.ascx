<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Firmenangebot" %>
<script type="text/javascript">
  function alertCallBackFn(arg) { }
  function alertCallBackFn1(arg) { }
</script>
<h2><asp:Label ID="Label1" runat="server" Text="Angebot" /></h2>
<asp:Panel ID="Panel1" runat="server" CssClass="box">
  <table>
    <tr>
      <td>Beruf<br />
        <telerik:RadListBox ID="RadListBox1" runat="server" DataSourceID="SqlDataBerufe"
            DataTextField="Bezeichnung" DataValueField="Berufnr" Height="200px" Width="260px" /></td>
      <td>Ansprechpartner <telerik:RadButton ID="RadButton2" runat="server" Text="Aktualisieren" CausesValidation="false" /><br />
        <telerik:RadListBox ID="RadListBox2" runat="server" DataSourceID="SqlDataAnsprechpartner"
            DataTextField="Ansprechpartner" DataValueField="AnsprechpartnerNr" Height="200px" Width="200px" /></td>
      <td>Zeit<br />
        <telerik:RadListBox ID="RadListBox3" runat="server" DataSourceID="SqlDataZeiten"
            DataTextField="Bezeichnung" DataValueField="ZeitNr" Height="200px" Width="200px" /></td>
    </tr>
    <tr>
      <td>Anzahl Plätze<br />
        <telerik:RadComboBox ID="RadComboBox1" runat="server" DataSourceID="SqlDataSourceAnzahl"
            DataTextField="Anzahl" DataValueField="Anzahl" /></td>
      <td>Ab Schulstufe<br />
        <telerik:RadComboBox ID="RadComboboxKlasse" runat="server" DataSourceID="SqlDataSourceKlasse"
            DataTextField="Bezeichnung" DataValueField="StufeNr" /></td>
      <td><br /><telerik:RadButton ID="RadButton1" runat="server" Text="Angebot hinzufügen" CausesValidation="false" /></td>
    </tr>
  </table>
  <p>Fehlt ein Beruf in der Liste? <telerik:RadButton ID="RadButton4" runat="server" Text="Neuen Beruf anfragen" CausesValidation="false" /></p>
  <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataFirmaBeruf" AutoGenerateColumns="false"
      AllowAutomaticUpdates="true" AllowAutomaticDeletes="true">
    <MasterTableView DataKeyNames="FirmaBerufNr" EditMode="EditForms">
      <Columns>
        <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
        <telerik:GridBoundColumn UniqueName="Beruf" DataField="Beruf" HeaderText="Beruf" ReadOnly="true" />
        <telerik:GridBoundColumn UniqueName="Zeit" DataField="Zeit" HeaderText="Zeit" ReadOnly="true" />
        <telerik:GridBoundColumn UniqueName="Ansprechpartner" DataField="Ansprechpartner" HeaderText="Ansprechpartner" ReadOnly="true" />
        <telerik:GridBoundColumn UniqueName="Anzahl" DataField="Anzahl" HeaderText="Plätze" ReadOnly="true" />
        <telerik:GridBoundColumn UniqueName="Stufe" DataField="Stufe" HeaderText="Ab Stufe" ReadOnly="true" />
        <telerik:GridBoundColumn UniqueName="SchuelerBemerkung" DataField="SchuelerBemerkung" HeaderText="Bemerkung für Schüler"
            ColumnEditorID="EditSchuelerBemerkung" ConvertEmptyStringToNull="false" />
        <telerik:GridBoundColumn UniqueName="StandortBemerkung" DataField="StandortBemerkung" HeaderText="Standort"
            ColumnEditorID="EditStandortBemerkung" ConvertEmptyStringToNull="false" />
        <telerik:GridBoundColumn UniqueName="Zugeteilt" DataField="Zugeteilt" HeaderText="Zugeteilt" ReadOnly="true" />
        <telerik:GridButtonColumn UniqueName="DeleteColumn" CommandName="Delete" Text="Löschen" ConfirmText="Angebot löschen?" />
      </Columns>
    </MasterTableView>
  </telerik:RadGrid>
  <telerik:GridTextBoxColumnEditor ID="EditSchuelerBemerkung" runat="server" TextBoxMode="MultiLine" TextBoxStyle-Width="300px" />
  <telerik:GridTextBoxColumnEditor ID="EditStandortBemerkung" runat="server" TextBoxMode="MultiLine" TextBoxStyle-Width="300px" />
  <p><telerik:RadButton ID="RadButton3" runat="server" Text="Zurück" CausesValidation="false" />
     <telerik:RadButton ID="RadButton5" runat="server" Text="Abschliessen" CausesValidation="false" />
     <telerik:RadButton ID="RadButton6" runat="server" Text="Report anzeigen" CausesValidation="false" /></p>
</asp:Panel>
<asp:SqlDataSource ID="SqlDataBerufe" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT Berufnr, Bezeichnung FROM Beruf WHERE Aktiv = 1 ORDER BY Bezeichnung" />
<asp:SqlDataSource ID="SqlDataZeiten" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT ZeitNr, Bezeichnung FROM Zeiten WHERE Aktiv = 1 ORDER BY Reihenfolge" />
<asp:SqlDataSource ID="SqlDataAnsprechpartner" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT AnsprechpartnerNr, Name + ' ' + Vorname AS Ansprechpartner FROM Ansprechpartner WHERE FirmaNr = @FirmaNr AND Aktiv = 1 ORDER BY Name, Vorname">
  <SelectParameters>
    <asp:SessionParameter Name="FirmaNr" SessionField="Firmanr" Type="Int32" />
  </SelectParameters>
</asp:SqlDataSource>
<asp:SqlDataSource ID="SqlDataFirmaBeruf" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT fb.FirmaBerufNr, b.Bezeichnung AS Beruf, z.Bezeichnung AS Zeit, a.Name + ' ' + a.Vorname AS Ansprechpartner, fb.Anzahl, s.Bezeichnung AS Stufe, fb.SchuelerBemerkung, fb.StandortBemerkung, (SELECT COUNT(*) FROM Zuteilung zu WHERE zu.FirmaBerufNr = fb.FirmaBerufNr AND zu.Aktiv = 1) AS Zugeteilt FROM FirmaBeruf fb INNER JOIN Beruf b ON b.Berufnr = fb.Berufnr LEFT JOIN Zeiten z ON z.ZeitNr = fb.ZeitNr LEFT JOIN Ansprechpartner a ON a.AnsprechpartnerNr = fb.AnsprechpartnerNr LEFT JOIN Stufe s ON s.StufeNr = fb.KlasseNr WHERE fb.FirmaNr = @FirmaNr AND fb.Aktiv = 1 ORDER BY b.Bezeichnung, z.Reihenfolge"
    UpdateCommand="UPDATE FirmaBeruf SET SchuelerBemerkung = @SchuelerBemerkung, StandortBemerkung = @StandortBemerkung, Mutiert_am = getdate() WHERE FirmaBerufNr = @FirmaBerufNr"
    DeleteCommand="UPDATE FirmaBeruf SET Aktiv = 0, Mutiert_am = getdate() WHERE FirmaBerufNr = @FirmaBerufNr">
  <SelectParameters>
    <asp:SessionParameter Name="FirmaNr" SessionField="Firmanr" Type="Int32" />
  </SelectParameters>
  <UpdateParameters>
    <asp:Parameter Name="SchuelerBemerkung" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="StandortBemerkung" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="FirmaBerufNr" Type="Int32" />
  </UpdateParameters>
  <DeleteParameters>
    <asp:Parameter Name="FirmaBerufNr" Type="Int32" />
  </DeleteParameters>
</asp:SqlDataSource>
<asp:SqlDataSource ID="SqlDataSourceKlasse" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT StufeNr, Bezeichnung FROM Stufe ORDER BY StufeNr" />
<asp:SqlDataSource ID="SqlDataSourceAnzahl" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT Anzahl FROM Anzahl ORDER BY Anzahl" />
<telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
<telerik:RadWindow ID="RadWindow1" runat="server" NavigateUrl="~/UserControls/Berufsanfrage.aspx" Width="500px" Height="220px" />
