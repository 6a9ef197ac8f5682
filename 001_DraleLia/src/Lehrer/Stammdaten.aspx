<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Stammdaten" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <script type="text/javascript">
    function alertCallBackFnError(arg) { }
  </script>
  <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <asp:Panel ID="Panel1" runat="server" CssClass="box">
      <h2>Persönliche Daten</h2>
      <p><asp:Label ID="Label3" runat="server" Text="Anrede" /><br />
        <telerik:RadComboBox ID="txtAnredea" runat="server">
          <Items>
            <telerik:RadComboBoxItem Text="Frau" Value="Frau" />
            <telerik:RadComboBoxItem Text="Herr" Value="Herr" />
          </Items>
        </telerik:RadComboBox></p>
      <p>Name<br /><telerik:RadTextBox ID="txtName" runat="server" /></p>
      <p>Vorname<br /><telerik:RadTextBox ID="txtVorname" runat="server" /></p>
      <p><asp:Label ID="Label4" runat="server" Text="Schulhaus" /><br />
        <telerik:RadComboBox ID="RadComboBox1" runat="server" DataSourceID="SqlDataSource2" DataTextField="Bezeichnung" DataValueField="Schulhausnr" /></p>
      <p>Telefon<br /><telerik:RadTextBox ID="txtTelefon" runat="server" /></p>
      <p><asp:Label ID="Label1" runat="server" Text="Natel" /><br /><telerik:RadTextBox ID="txtNatel" runat="server" /></p>
      <p><asp:Label ID="Label2" runat="server" Text="E-Mail-Adresse" /><br /><telerik:RadTextBox ID="txtEMail" runat="server" /></p>
    </asp:Panel>
    <telerik:GridDropDownListColumnEditor ID="DropSchulhaus" runat="server" DropDownStyle-Width="200px" />
    <asp:Panel ID="RadPanel" runat="server" CssClass="box">
      <h2>Klassen</h2>
      <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="false"
          AllowAutomaticInserts="true" AllowAutomaticUpdates="true">
        <MasterTableView DataKeyNames="KlasseNr" CommandItemDisplay="Top" EditMode="EditForms">
          <Columns>
            <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
            <telerik:GridBoundColumn UniqueName="Bezeichnung" DataField="Bezeichnung" HeaderText="Klasse" />
            <telerik:GridDropDownColumn UniqueName="Schulhausnr" DataField="Schulhausnr" HeaderText="Schulhaus"
                DataSourceID="SqlDataSource2" ListTextField="Bezeichnung" ListValueField="Schulhausnr" ColumnEditorID="DropSchulhaus" />
            <telerik:GridDropDownColumn UniqueName="Klassentyp" DataField="Klassentyp" HeaderText="Schulstufe"
                DataSourceID="SqlDataSource3" ListTextField="Bezeichnung" ListValueField="StufeNr" />
            <telerik:GridDropDownColumn UniqueName="Anzahl" DataField="Anzahl" HeaderText="Anzahl Schüler"
                DataSourceID="SqlDataSourceAnzahl" ListTextField="Anzahl" ListValueField="Anzahl" />
            <telerik:GridCheckBoxColumn UniqueName="Aktiv" DataField="Aktiv" HeaderText="Aktiv" DefaultInsertValue="True" />
          </Columns>
        </MasterTableView>
      </telerik:RadGrid>
    </asp:Panel>
    <p><telerik:RadButton ID="btnSpeichern" runat="server" Text="Speichern und weiter zu den Schülern" /></p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT KlasseNr, Bezeichnung, Schulhausnr, Klassentyp, Anzahl, Aktiv FROM Klasse WHERE LehrerNr = @LehrerNr ORDER BY Bezeichnung"
      InsertCommand="INSERT INTO Klasse (Bezeichnung, LehrerNr, Schulhausnr, Klassentyp, Anzahl, Aktiv) VALUES (@Bezeichnung, @LehrerNr, @Schulhausnr, @Klassentyp, @Anzahl, @Aktiv)"
      UpdateCommand="UPDATE Klasse SET Bezeichnung = @Bezeichnung, Schulhausnr = @Schulhausnr, Klassentyp = @Klassentyp, Anzahl = @Anzahl, Aktiv = @Aktiv, Mutiert_am = getdate() WHERE KlasseNr = @KlasseNr">
    <SelectParameters>
      <asp:SessionParameter Name="LehrerNr" SessionField="Lehrer" Type="Int32" />
    </SelectParameters>
    <InsertParameters>
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="false" />
      <asp:SessionParameter Name="LehrerNr" SessionField="Lehrer" Type="Int32" />
      <asp:Parameter Name="Schulhausnr" Type="Int32" />
      <asp:Parameter Name="Klassentyp" Type="Int32" />
      <asp:Parameter Name="Anzahl" Type="Int32" />
      <asp:Parameter Name="Aktiv" Type="Boolean" DefaultValue="True" />
    </InsertParameters>
    <UpdateParameters>
      <asp:Parameter Name="Bezeichnung" Type="String" ConvertEmptyStringToNull="false" />
      <asp:Parameter Name="Schulhausnr" Type="Int32" />
      <asp:Parameter Name="Klassentyp" Type="Int32" />
      <asp:Parameter Name="Anzahl" Type="Int32" />
      <asp:Parameter Name="Aktiv" Type="Boolean" />
      <asp:Parameter Name="KlasseNr" Type="Int32" />
    </UpdateParameters>
  </asp:SqlDataSource>
  <asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT Schulhausnr, Bezeichnung FROM Schulhaus ORDER BY Bezeichnung" />
  <asp:SqlDataSource ID="SqlDataSource3" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT StufeNr, Bezeichnung FROM Stufe ORDER BY StufeNr" />
  <asp:SqlDataSource ID="SqlDataSourceAnzahl" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT Anzahl FROM Anzahl ORDER BY Anzahl" />
</form>
</body>
</html>
