<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.Menu" %>
<asp:Menu ID="NavigationMenu" runat="server" Orientation="Horizontal" />
