Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class RegisterActivation
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' A missing Code parameter compares equal to an empty string, so the panels then keep their
    ''' markup visibility. The query string key lookup ignores case, so code and Code read the same
    ''' value.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Request.QueryString("Code") = "" Then

            Dim db As New clsDatahandling
            If db.User_Activation(Request.QueryString("code")) Then
                Panel1.Visible = True
                Panel2.Visible = False
            Else
                Panel1.Visible = False
                Panel2.Visible = True
            End If
        End If
    End Sub

    Protected Sub btnsend_Click(sender As Object, e As EventArgs) Handles btnsend.Click
        If Page.IsValid Then
            Dim db As New clsDatahandling
            Dim ds As New DataSet
            ' Resends the activation mail. The first user with this e-mail supplies its
            ' VerifyString, with quotes doubled to keep the address inside the SQL literal.
            ds = db.Get_Tabledata("Select top 1 * from web_user where email = '" & txtemail.Text.Replace("'", "''") & "'", False, True)
            If ds.Tables(0).Rows.Count < 1 Then
                lblMessage.Text = "E-Mail-Adresse ist unbekannt. Bitte wiederholen Sie den Vorgang."
            Else
                Dim verifystring As String = ds.Tables(0).Rows(0)("VerifyString")
                ds.Tables.Clear()
                Dim body As String
                ' Template 1 of Web_MailTexte provides the subject and body. [Weblink] and
                ' [RegisterLink] are replaced with the WebSite setting and with the confirmation
                ' URL carrying the verify string as Code.
                ds = db.Get_Tabledata("Select * from Web_MailTexte where nreintrag=1", False, True)

                body = ds.Tables(0).Rows(0)("Inhalt")
                body = body.Replace("[Weblink]", System.Web.Configuration.WebConfigurationManager.AppSettings("WebSite"))
                body = body.Replace("[RegisterLink]", System.Web.Configuration.WebConfigurationManager.AppSettings("WebSite") + "/user/RegisterBestaetigung.aspx?fnkt=Aktivierung&Code=" & verifystring)
                Dim mail As New clsSendMail
                ' The message goes to the address as typed, and only then is the success text set.
                clsSendMail.SendMailMessage("", txtemail.Text, "", "", ds.Tables(0).Rows(0)("Betreff").ToString, body)
                lblMessage.Text = "Ein E-Mail mit den Aktivierungsinformationen wurde Ihnen soben zugestellt."
            End If
        End If
    End Sub
End Class
