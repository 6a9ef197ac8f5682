''' <summary>
''' Web page that deletes or deactivates chosen groups of data in one button click, only after a
''' confirmation checkbox is ticked. Each ticked group checkbox runs its own clsDatahandling call in
''' a fixed order.
''' </summary>
Public Class DelData
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub btnZusammenfassung_Click(sender As Object, e As EventArgs) Handles btnZusammenfassung.Click
        ' Without the confirmation tick, nothing is changed and only a prompt is shown.
        If cbboxDel.Checked = False Then
            Label1.Text = "Bestätigen Sie bitte die Mutation durch Anhacken des Kästchens unterhalb des Knopfes."
        Else
            Dim datahandling As New clsDatahandling
            If cbboxFirmen.Checked = True Then
                datahandling.Delete_Firmen()
            End If

            If cbboxAnsprechpartner.Checked = True Then
                datahandling.Delete_Ansprechpartner()
            End If

            If cbboxAngebot.Checked = True Then
                datahandling.Delete_Angebot()
            End If

            If cbboxKlassen.Checked = True Then
                datahandling.Delete_Klasse()
            End If

            If cbboxLehrer.Checked = True Then
                datahandling.Delete_Lehrer()
            End If

            If cbboxSchueler.Checked = True Then
                datahandling.Delete_Schueler()
                ' The wishes' keys start again at 1, so their assignments go with them.
                datahandling.Delete_Zuteilung()
            End If

            If cbboxFirmenNotAktuell.Checked = True Then
                ' CInt throws if the session value is present but not numeric.
                datahandling.Firmen_Inaktivieren(CInt(Session("Userid")))
            End If

            If cbboxInaktieBerufsbilder.Checked = True Then
                datahandling.Inaktive_Berufsangebote_loeschen(CInt(Session("Userid")))
            End If

            ' Clearing the tick forces a fresh confirmation before the next run.
            cbboxDel.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Ticking companies pre-selects contacts and offers too, though the user may untick them
    ''' before clicking.
    ''' </summary>
    Protected Sub cbboxFirmen_CheckedChanged(sender As Object, e As EventArgs) Handles cbboxFirmen.CheckedChanged
        cbboxAnsprechpartner.Checked = True
        cbboxAngebot.Checked = True
    End Sub
End Class
