' Page that shows an option text when it loads and, on a button click, passes the session's
' company and user numbers to Firma_aktivieren.
Option Strict On
Imports Telerik.Web.UI

Public Class Firmenaktualisierung
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim CLs As New clsDatahandling
        Label2.Text = CLs.Get_Option(15)

    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click
        Dim CLs As New clsDatahandling
        ' A non-numeric session value makes CInt throw, so the redirect below runs only after
        ' Firma_aktivieren returns.
        CLs.Firma_aktivieren(CInt(Session("Firmanr")), CInt(Session("Userid")))

        Response.Redirect("~/firmen/firmendaten1.aspx")
    End Sub
End Class
