''' <summary>
''' Builds a templated e-mail for one firm and sends it. On first load, the query value "firmen=all"
''' shows and binds a list of firms and fills the mail for the first one, and a "Firmanr" value
''' fills it for that single firm. Filling loads the recipient address and the subject and body of
''' template 4. It then replaces [Weblink] from the WebSite app setting, [Anrede] from the firm's
''' address salutation and [Userid] from an active user. The send button mails the editor text. In
''' list mode, each successful send selects and fills the next firm, so repeated clicks walk down
''' the list.
''' </summary>
Public Class MailClient
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then

            ' List visibility set here is what the send button later checks to decide whether to
            ' advance through firms.
            If Request.QueryString("firmen") = "all" Then
                RadListBox1.Visible = True
                RadListBox1.DataBind()
                ' Index 0 is selected before the count check, and the first firm's mail is
                ' prepared only when the bound list has items.
                RadListBox1.SelectedIndex = 0
                If RadListBox1.Items.Count > 0 Then Prepare_Mail_1(4, CInt(RadListBox1.SelectedValue))

            Else
                RadListBox1.Visible = False
            End If

            ' This runs after the list handling, so a Firmanr value overwrites any fields already
            ' filled for the first list entry.
            If Request.QueryString("Firmanr") <> "" Then
                Prepare_Mail(4)
            Else
                ' Passing -1 makes Prepare_Mail return at once, so the recipient, subject and
                ' editor keep their markup values.
                Prepare_Mail(-1)
            End If



        End If

    End Sub
    ''' <summary>
    ''' Firm number comes from the Firmanr query value; only mailnr 4 fills the subject and body.
    ''' </summary>
    Private Sub Prepare_Mail(ByVal mailnr As Integer)
        If mailnr = -1 Then
            Exit Sub
        End If

        Dim myds As New DataSet
        Dim myhandling As New clsDatahandling
        Dim mytext As String
        Dim myfirma As New DataTable

        myfirma = myhandling.Get_Firma(CInt(Request.QueryString("Firmanr")))


        ' Without a matching firm row the recipient box keeps its current text.
        If myfirma.Rows.Count > 0 Then
            RadTextBox1.Text = myfirma.Rows(0)("Email").ToString
        End If

        Select Case mailnr
            Case 4
                ' Betreff becomes the subject and Inhalt the body, whose placeholders are replaced
                ' below.
                myds = myhandling.Get_Tabledata("Select * from Web_MailTexte where nreintrag=" & mailnr.ToString, False, True)
                RadTextBox2.Text = CStr(myds.Tables(0).Rows(0)("Betreff"))
                mytext = CStr(myds.Tables(0).Rows(0)("Inhalt"))
                myds.Tables.Clear()

                myds = myhandling.Get_Tabledata("Select * from firmenadressen where firmanr=" & CInt(Request.QueryString("Firmanr")).ToString, False, True)
                mytext = mytext.Replace("[Weblink]", System.Web.Configuration.WebConfigurationManager.AppSettings("WebSite"))

                ' A missing address row or a null Briefanrede makes CStr or the row lookup throw,
                ' so the generic salutation is used instead.
                Try
                    mytext = mytext.Replace("[Anrede]", CStr(myds.Tables(0).Rows(0)("Briefanrede")))
                Catch
                    mytext = mytext.Replace("[Anrede]", "Sehr geehrte Damen und Herren")
                End Try



                myds.Tables.Clear()
                ' The first active user of type 2 for the firm fills [Userid]; with no such user
                ' the placeholder is removed.
                myds = myhandling.Get_Tabledata("Select * from web_user where aktiv=1 and usertype=2 and firmanr=" & CInt(Request.QueryString("Firmanr")).ToString, False, True)
                Try
                    mytext = mytext.Replace("[Userid]", CStr(myds.Tables(0).Rows(0)("username")))
                Catch
                    mytext = mytext.Replace("[Userid]", "")
                End Try

                Editor1.Text = mytext
            Case Else
                mytext = mytext.Replace("[Weblink]", System.Web.Configuration.WebConfigurationManager.AppSettings("WebSite"))
                mytext = mytext.Replace("[Anrede]", "Sehr geehrte Damen und Herren")
        End Select


    End Sub
    ''' <summary>
    ''' Same filling as Prepare_Mail, but the firm number is passed in by list mode instead of read
    ''' from the query string.
    ''' </summary>
    Private Sub Prepare_Mail_1(ByVal mailnr As Integer, ByVal firmanr As Integer)
        If mailnr = -1 Then
            Exit Sub
        End If

        Dim myds As New DataSet
        Dim myhandling As New clsDatahandling
        Dim mytext As String
        Dim myfirma As New DataTable

        myfirma = myhandling.Get_Firma(firmanr)


        RadTextBox1.Text = myfirma.Rows(0)("Email").ToString

        Select Case mailnr
            Case 4
                myds = myhandling.Get_Tabledata("Select * from Web_MailTexte where nreintrag=" & mailnr.ToString, False, True)
                RadTextBox2.Text = CStr(myds.Tables(0).Rows(0)("Betreff"))
                mytext = CStr(myds.Tables(0).Rows(0)("Inhalt"))
                myds.Tables.Clear()

                myds = myhandling.Get_Tabledata("Select * from firmenadressen where firmanr=" & firmanr.ToString, False, True)
                mytext = mytext.Replace("[Weblink]", System.Web.Configuration.WebConfigurationManager.AppSettings("WebSite"))
                Try
                    mytext = mytext.Replace("[Anrede]", CStr(myds.Tables(0).Rows(0)("Briefanrede")))
                Catch
                    mytext = mytext.Replace("[Anrede]", "Sehr geehrte Damen und Herren")
                End Try

                myds.Tables.Clear()
                myds = myhandling.Get_Tabledata("Select * from web_user where aktiv=1 and usertype=2 and firmanr=" & firmanr.ToString, False, True)
                Try
                    mytext = mytext.Replace("[Userid]", CStr(myds.Tables(0).Rows(0)("username")))
                Catch
                    mytext = mytext.Replace("[Userid]", "")
                End Try

                Editor1.Text = mytext
            Case Else
                mytext = mytext.Replace("[Weblink]", System.Web.Configuration.WebConfigurationManager.AppSettings("WebSite"))
                mytext = mytext.Replace("[Anrede]", "Sehr geehrte Damen und Herren")
        End Select


    End Sub

    Protected Sub RadButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton1.Click
        If RadListBox1.Visible = True Then
            Dim mymail As New clsSendMail
            Try
                clsSendMail.SendMailMessage("", RadTextBox1.Text, "", "", RadTextBox2.Text, Editor1.Text)
                lblMessage.Text = "E-Mail wurde zugestellt"
                ' Advances only below the last item; e.g. with 3 firms, after sending to index 2
                ' the fields stay on that firm.
                If RadListBox1.SelectedIndex < RadListBox1.Items.Count - 1 Then
                    RadListBox1.SelectedIndex = RadListBox1.SelectedIndex + 1
                    Prepare_Mail_1(4, CInt(RadListBox1.SelectedValue))
                End If
            Catch ex As Exception
                ' The selection is not advanced on failure, so the same firm can be retried.
                lblMessage.Text = "Fehler: " & ex.Message
            End Try
        Else
            Dim mymail As New clsSendMail
            Try
                clsSendMail.SendMailMessage("", RadTextBox1.Text, "", "", RadTextBox2.Text, Editor1.Text)
                lblMessage.Text = "E-Mail wurde zugestellt"
            Catch ex As Exception
                lblMessage.Text = "E-Mail konnte nicht zugestellt werden: " & ex.Message
            End Try

        End If

    End Sub

    ''' <summary>
    ''' A manual pick refills the recipient, subject and body for the chosen firm.
    ''' </summary>
    Private Sub RadListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadListBox1.SelectedIndexChanged
        Prepare_Mail_1(4, CInt(RadListBox1.SelectedValue))
    End Sub
End Class
