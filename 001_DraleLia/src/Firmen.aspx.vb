Public Class Firmen
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    Protected Sub btnNeueFirma_Click(sender As Object, e As EventArgs) Handles btnNeueFirma.Click
        Dim firmanr As Integer
        Dim dh As New clsDatahandling
        ' The key is fetched before the insert and reused for the update and the redirect.
        firmanr = dh.Get_NewDBKey("Firma")

        If dh.Insert_Firma(firmanr) Then
            ' The placeholder name marks the new record until its details are edited.
            dh.UpdateTable("Firma", "NameZ1", "*** Neue Firma ***", True, "Firmanr", firmanr)
            ' The redirect happens only when Insert_Firma reports success.
            Response.Redirect("~/Firmen/Firmendaten1.aspx?Firmanr=" & firmanr.ToString)
        End If

    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click
        Response.Redirect("~/Administration/MailClient.aspx?Firmen=all")
    End Sub
End Class
