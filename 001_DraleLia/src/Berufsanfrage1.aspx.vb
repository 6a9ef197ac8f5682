' Handles a request for a new job title and shows each result in a RadAlert whose image path comes
' from the Imagepath app setting. On click, an active title with the same name produces an error
' alert and stops the request. Otherwise it fills mail template 3 with the typed title and the
' session company's address data, then mails it to the recipient stored as option 6 and confirms.
' The second button leaves without sending and goes to the company data page.
Imports System.Data
Imports Telerik.Web.UI
Imports System.Web.Configuration

Public Class Berufsanfrage1
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click
        Dim dsi As New DataSet
        Dim dtb As clsDatahandling
        dtb = New clsDatahandling
        ' Because of the aktiv=1 filter, an inactive title with the same name does not block a new
        ' request. Quotes are doubled to stay inside the SQL literal.
        dsi = dtb.Get_Tabledata("Select * from beruf where aktiv=1 and bezeichnung='" & RadTextBox1.Text.Replace("'", "''") & "'", False, True)
        Dim Mailtext As String
        Dim Mailbetreff As String
        Dim ImagePath As String
        If dsi.Tables(0).Rows.Count > 0 Then
            ' The setting is joined directly to the file name, so its value needs a trailing path
            ' separator.
            ImagePath = WebConfigurationManager.AppSettings("Imagepath") & "Error.png"
            RadWindowManager1.RadAlert("Der eingegebene Beruf ist bereits vorhanden Bitte überprüfen Sie Ihre Eingaben.", 330, 100, "Fehler", "alertCallBackFnError", ImagePath)
            Exit Sub
        End If
        dsi.Tables.Clear()
        'Mailtexte auslesen
        dsi = dtb.Get_Tabledata("Select * from Web_MailTexte where nreintrag=3", False, True)
        ' Rows(0) needs template 3 to exist; an empty result throws here, after the duplicate
        ' check.
        Mailtext = dsi.Tables(0).Rows(0).Item("Inhalt")
        Mailbetreff = dsi.Tables(0).Rows(0).Item("Betreff")
        'Mailtext ersetzten
        Mailtext = Mailtext.Replace("[Beruf]", RadTextBox1.Text)

        'Mailsender und Mailempfänger herausfinden
        dsi.Tables.Clear()
        dsi = dtb.Get_Tabledata("Select * from optionen where optionnr=6", False, True)
        Dim strEmpfaenger As String
        strEmpfaenger = dsi.Tables(0).Rows(0).Item("Inhalt")
        dsi.Tables.Clear()
        'Firmendaten
        Dim dtf As New DataTable
        dtf = dtb.Get_Firma(Session("Firmanr"))
        ' Replace changes every occurrence of a placeholder and leaves the template unchanged
        ' where a placeholder is absent.
        Mailtext = Mailtext.Replace("[Firma]", dtf.Rows(0).Item("NameZ1") + " " + dtf.Rows(0).Item("NameZ2"))
        Mailtext = Mailtext.Replace("[Strasse]", dtf.Rows(0).Item("Strasse"))
        Mailtext = Mailtext.Replace("[PLZ]", dtf.Rows(0).Item("Plz"))
        Mailtext = Mailtext.Replace("[Ort]", dtf.Rows(0).Item("Ort"))
        Mailtext = Mailtext.Replace("[Telefon]", dtf.Rows(0).Item("Tel"))
        Mailtext = Mailtext.Replace("[EMail]", dtf.Rows(0).Item("EMail"))
        'Mail senden
        Dim SendMail As New clsSendMail
        ' Only recipient, subject and body are filled; the other address arguments are passed as
        ' empty strings.
        Call clsSendMail.SendMailMessage("", strEmpfaenger, "", "", Mailbetreff, Mailtext)
        ImagePath = WebConfigurationManager.AppSettings("Imagepath") & "info1.png"
        RadWindowManager1.RadAlert("Ihre Anfrage wurde erfolgreich übermittelt.", 330, 100, "Bestätigung", "alertCallBackFn", ImagePath)

    End Sub

    Protected Sub RadButton2_Click(sender As Object, e As EventArgs) Handles RadButton2.Click
        ' Navigates away without checking or sending anything, passing Tab=3 in the query string.
        Response.Redirect("~/Firmen/Firmendaten1.aspx?Tab=3")
    End Sub
End Class
