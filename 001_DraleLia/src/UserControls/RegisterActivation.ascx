<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.RegisterActivation" %>
<asp:Panel ID="Panel1" runat="server" Visible="false">
  <p>Ihr Benutzerkonto ist aktiviert.</p>
  <p><asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="~/Default.aspx" Text="Zur Anmeldung" /></p>
</asp:Panel>
<asp:Panel ID="Panel2" runat="server" Visible="false">
  <p>Der Aktivierungscode ist ungültig.</p>
  <p><asp:HyperLink ID="Register_as_Company" runat="server" NavigateUrl="~/Firmen/Firmendaten1.aspx?RegisterAsCompany=True" Text="Als Firma registrieren" />
     <asp:HyperLink ID="HyperLink2" runat="server" NavigateUrl="~/Lehrer/LehrerRegister.aspx" Text="Als Lehrperson registrieren" /></p>
</asp:Panel>
<asp:Panel ID="Panel3" runat="server" DefaultButton="btnsend" CssClass="box">
  <p>Aktivierungs-E-Mail erneut senden an<br /><telerik:RadTextBox ID="txtemail" runat="server" />
    <asp:RegularExpressionValidator ID="CV3" runat="server" ControlToValidate="txtemail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Die E-Mail-Adresse ist ungültig." CssClass="error" /></p>
  <p><telerik:RadButton ID="btnsend" runat="server" Text="Senden" /></p>
  <p><asp:Label ID="lblMessage" runat="server" /></p>
</asp:Panel>
