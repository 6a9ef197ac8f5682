<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.Firmen" %>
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
    <h2>Firmen</h2>
    <p><telerik:RadButton ID="btnNeueFirma" runat="server" Text="Neue Firma" />
       <telerik:RadButton ID="RadButton1" runat="server" Text="Mail an alle Firmen" /></p>
    <telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="False"
        AllowAutomaticUpdates="True" AllowPaging="True" PageSize="30" AllowSorting="True">
      <MasterTableView DataKeyNames="FirmaNr" EditMode="InPlace">
        <Columns>
          <telerik:GridEditCommandColumn UniqueName="EditCommandColumn" />
          <telerik:GridBoundColumn DataField="FirmaNr" HeaderText="Nr" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="NameZ1" HeaderText="Firma" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="NameZ2" HeaderText="Zusatz" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="Ort" HeaderText="Ort" ReadOnly="True" />
          <telerik:GridBoundColumn DataField="EMail" HeaderText="E-Mail" ReadOnly="True" />
          <telerik:GridCheckBoxColumn DataField="Aktiv" HeaderText="Aktiv" />
          <telerik:GridCheckBoxColumn DataField="Aktuell" HeaderText="Aktuell" />
          <telerik:GridHyperLinkColumn UniqueName="Daten" Text="Daten" DataNavigateUrlFields="FirmaNr"
              DataNavigateUrlFormatString="~/Firmen/Firmendaten1.aspx?Firmanr={0}" />
          <telerik:GridHyperLinkColumn UniqueName="Mail" Text="Mail" DataNavigateUrlFields="FirmaNr"
              DataNavigateUrlFormatString="~/Administration/MailClient.aspx?Firmanr={0}" />
        </Columns>
      </MasterTableView>
    </telerik:RadGrid>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:LPConnectionString %>"
      SelectCommand="SELECT FirmaNr, NameZ1, NameZ2, Ort, EMail, Aktiv, Aktuell FROM Firma ORDER BY NameZ1"
      UpdateCommand="UPDATE Firma SET Aktiv = @Aktiv, Aktuell = @Aktuell, Mutiert_am = getdate() WHERE FirmaNr = @FirmaNr">
    <UpdateParameters>
      <asp:Parameter Name="Aktiv" Type="Boolean" />
      <asp:Parameter Name="Aktuell" Type="Boolean" />
      <asp:Parameter Name="FirmaNr" Type="Int32" />
    </UpdateParameters>
  </asp:SqlDataSource>
</form>
</body>
</html>
