Imports Telerik.Web.UI
Imports System.Data
Imports System.Web.Configuration

Public Class NewPassword
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Runs the reset request in order: check the captcha, then look up a web_user row matching
    ''' both the entered username and email, then fill mail template row 2 and mail it, then
    ''' redirect. Every failure stops at a message in lblError.
    ''' </summary>
    Protected Sub RadButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadButton1.Click
        Dim myDatahandling As New clsDatahandling
        Dim MyObject As clsSendMail
        Dim Userdaten As New DataSet
        Dim Mailtext As New DataSet
        Dim dummy As String

        ' When the captcha fails, no database query or mail happens.
        If Not (RadCaptcha1.IsValid) Then

            lblError.Text = "Eingegebener Sicherheitscode ist falsch."
        Else
            'Kontrolle ob Kombination Benutzer / EMailAdresse existiert
            Userdaten = myDatahandling.Get_Tabledata("Select * from web_user where username='" & txtBenutzername.Text.Replace("'", "''") & "' and email='" & txtEmail.Text.Replace("'", "''") & "'", False, True)
            'ungueltiges User/EMail wurde eingegeben

            If (Userdaten.Tables(0).Rows.Count < 1) Then
                ' Reached when no row matches the username and email pair.
                lblError.Text = "Benutzername/Passwort bzw. Kombination ist ungültig. Bitte wiederholen Sie Ihre Eingaben."
            Else
                Mailtext = myDatahandling.Get_Tabledata("Select * from Web_MailTexte where nreintrag=2", False, True)
                ' Rows(0) expects a Web_MailTexte row with nreintrag 2; Inhalt is the body and
                ' Betreff the subject.
                dummy = Mailtext.Tables(0).Rows(0).Item("Inhalt")
                ' The [Weblink], [Username] and [Passwort] placeholders take the WebSite app
                ' setting and the first matching user's stored values.
                dummy = dummy.Replace("[Weblink]", WebConfigurationManager.AppSettings("WebSite"))
                dummy = dummy.Replace("[Username]", Userdaten.Tables(0).Rows(0).Item("Username"))
                dummy = dummy.Replace("[Passwort]", Userdaten.Tables(0).Rows(0).Item("Passwort"))

                MyObject = New clsSendMail
                ' The recipient is the email stored in the matched row, sent through the shared
                ' SendMailMessage; the MyObject instance is not used for it.
                clsSendMail.SendMailMessage("", Userdaten.Tables(0).Rows(0).Item("email").ToString, "", "", Mailtext.Tables(0).Rows(0).Item("Betreff"), dummy)
                myDatahandling = Nothing
                Mailtext = Nothing
                MyObject = Nothing

                'Zur Passwortbestaetigungsseite navigieren
                Response.Redirect("~/User/NewPasswordBestaetigung.aspx")
            End If
        End If
    End Sub

    Protected Sub RadButton2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadButton1.Click

    End Sub
End Class
