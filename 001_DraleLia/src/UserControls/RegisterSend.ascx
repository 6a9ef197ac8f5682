<%@ Control Language="C#" AutoEventWireup="false" Inherits="DraleLia.RegisterSend" %>
<h2>Registrierung</h2>
<p>Vielen Dank für Ihre Registrierung. Wir haben Ihnen ein E-Mail mit dem Link zur Aktivierung Ihres Benutzerkontos gesandt.</p>
