' Handles a request for a new job title. On button click it looks the typed title up in the beruf
' table, and stops with a notice if it already exists. Otherwise it fills stored mail template 3
' with the title and the session company's contact data, then sends it to the recipient held in
' option 6. Either outcome ends in a RadAlert on the page.
Imports System.Data
Imports Telerik.Web.UI

Partial Public Class Berufsanfrage
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click

        Dim dsi As New DataSet
        Dim dtb As clsDatahandling
        dtb = New clsDatahandling
        ' Doubling single quotes keeps the typed text inside the SQL string literal, so O'Neil is
        ' queried as 'O''Neil'.
        dsi = dtb.Get_Tabledata("Select * from beruf where bezeichnung='" & RadTextBox1.Text.Replace("'", "''") & "'", False, True)
        Dim Mailtext As String
        Dim Mailbetreff As String
        ' Any matching row stops the request before templates are read or mail is sent.
        If dsi.Tables(0).Rows.Count > 0 Then
            RadWindowManager1.RadAlert("Die erfasste Berufsbezeichnung ist bereits vorhanden. Bitte eingaben überprüfen", 330, 100, "Bestätigung", "alertCallBackFn", "~/Bilder/info.png")
            Exit Sub
        End If

        'Mailtexte auslesen
        dsi = dtb.Get_Tabledata("Select * from Web_MailTexte where nreintrag=3", False, True)
        ' Template 3 and option 6 must each return a row, because Rows(0) throws on an empty
        ' result.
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
        ' Company data is selected by the Firmanr value in the session.
        dtf = dtb.Get_Firma(Session("Firmanr"))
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
        RadWindowManager1.RadAlert("Ihre Anfrage wurde erfolgreich übermittelt", 330, 100, "Bestätigung", "alertCallBackFn", "~/Bilder/info.png")

    End Sub

End Class
