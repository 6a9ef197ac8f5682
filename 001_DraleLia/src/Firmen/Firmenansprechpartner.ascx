<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Firmenansprechpartner" %>
<script type="text/javascript">
  function alertCallBackFnError(arg) { }
</script>
<telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
<asp:Panel ID="Panel1" runat="server" CssClass="box">
  <h2>Ansprechpartner</h2>
  <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="false"
      AllowAutomaticInserts="true" AllowAutomaticUpdates="true">
    <MasterTableView DataKeyNames="AnsprechpartnerNr" CommandItemDisplay="Top" EditMode="EditForms">
      <Columns>
        <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
        <telerik:GridDropDownColumn UniqueName="Anrede" DataField="Anrede" HeaderText="Anrede"
            DataSourceID="SqlDataSource2" ListTextField="Anrede" ListValueField="Anrede" />
        <telerik:GridBoundColumn UniqueName="Name" DataField="Name" HeaderText="Name" />
        <telerik:GridBoundColumn UniqueName="Vorname" DataField="Vorname" HeaderText="Vorname" />
        <telerik:GridBoundColumn UniqueName="Tel" DataField="Tel" HeaderText="Telefon" />
        <telerik:GridBoundColumn UniqueName="EMail" DataField="EMail" HeaderText="E-Mail" />
        <telerik:GridCheckBoxColumn UniqueName="Aktiv" DataField="Aktiv" HeaderText="Aktiv" DefaultInsertValue="True" />
      </Columns>
    </MasterTableView>
  </telerik:RadGrid>
  <p><telerik:RadButton ID="RadButton1" runat="server" Text="Zurück" CausesValidation="false" />
     <telerik:RadButton ID="RadButton2" runat="server" Text="Weiter" CausesValidation="false" /></p>
</asp:Panel>
<asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT AnsprechpartnerNr, Anrede, Name, Vorname, Tel, EMail, Aktiv FROM Ansprechpartner WHERE FirmaNr = @FirmaNr ORDER BY Name, Vorname"
    InsertCommand="INSERT INTO Ansprechpartner (FirmaNr, Anrede, Name, Vorname, Tel, EMail, Aktiv) VALUES (@FirmaNr, @Anrede, @Name, @Vorname, @Tel, @EMail, @Aktiv)"
    UpdateCommand="UPDATE Ansprechpartner SET Anrede = @Anrede, Name = @Name, Vorname = @Vorname, Tel = @Tel, EMail = @EMail, Aktiv = @Aktiv, Mutiert_am = getdate() WHERE AnsprechpartnerNr = @AnsprechpartnerNr">
  <SelectParameters>
    <asp:SessionParameter Name="FirmaNr" SessionField="Firmanr" Type="Int32" />
  </SelectParameters>
  <InsertParameters>
    <asp:SessionParameter Name="FirmaNr" SessionField="Firmanr" Type="Int32" />
    <asp:Parameter Name="Anrede" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Name" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Vorname" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Tel" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="EMail" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Aktiv" Type="Boolean" DefaultValue="True" />
  </InsertParameters>
  <UpdateParameters>
    <asp:Parameter Name="Anrede" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Name" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Vorname" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Tel" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="EMail" Type="String" ConvertEmptyStringToNull="false" />
    <asp:Parameter Name="Aktiv" Type="Boolean" />
    <asp:Parameter Name="AnsprechpartnerNr" Type="Int32" />
  </UpdateParameters>
</asp:SqlDataSource>
<asp:SqlDataSource ID="SqlDataSource2" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
    SelectCommand="SELECT 'Frau' AS Anrede UNION SELECT 'Herr' AS Anrede" />
