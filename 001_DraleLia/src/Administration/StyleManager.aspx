<%@ Page Language="C#" AutoEventWireup="false" Inherits="DraleLia.StyleManager" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
  <title>Lehrstellenparcours</title>
  <link rel="stylesheet" href="~/styles/site.css" runat="server" />
</head>
<body>
<form id="form1" runat="server">
  <telerik:RadScriptManager ID="ScriptManager1" runat="server" />
  <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
  <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
  <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
  <uc:Header1 ID="Header1" runat="server" />
  <uc:Menu1 ID="Menu1" runat="server" />
  <div class="content">
    <h2>Skin</h2>
    <p><telerik:RadComboBox ID="RadComboBox1" runat="server" OnSelectedIndexChanged="RadComboBox1_SelectedIndexChanged">
         <Items>
           <telerik:RadComboBoxItem Value="Default" Text="Default" />
           <telerik:RadComboBoxItem Value="Black" Text="Black" />
           <telerik:RadComboBoxItem Value="Hay" Text="Hay" />
           <telerik:RadComboBoxItem Value="Office2007" Text="Office2007" />
           <telerik:RadComboBoxItem Value="Outlook" Text="Outlook" />
           <telerik:RadComboBoxItem Value="Simple" Text="Simple" />
           <telerik:RadComboBoxItem Value="Sunset" Text="Sunset" />
           <telerik:RadComboBoxItem Value="Vista" Text="Vista" />
           <telerik:RadComboBoxItem Value="Web20" Text="Web20" />
           <telerik:RadComboBoxItem Value="WebBlue" Text="WebBlue" />
           <telerik:RadComboBoxItem Value="Windows7" Text="Windows7" />
         </Items>
       </telerik:RadComboBox>
       <telerik:RadButton ID="RadButton1" runat="server" Text="Übernehmen" /></p>
    <p><asp:Image ID="Image1" runat="server" ImageUrl="~/Bilder/info.png" AlternateText="Info" />
       Der Skin gilt für die Telerik-Steuerelemente aller Seiten.</p>
  </div>
  <uc:Footer ID="Footer1" runat="server" />
</form>
</body>
</html>
