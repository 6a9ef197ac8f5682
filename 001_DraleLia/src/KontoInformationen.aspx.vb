Imports System.Data
Imports System.Web.UI.WebControls
Public Class KontoInformationen
    Inherits System.Web.UI.Page

    Private pw As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Fields are filled only on the first request, so a postback does not overwrite what the
        ' user typed before saving.
        If Not Page.IsPostBack Then

            Dim dh As New clsDatahandling

            Dim dsUser As New DataSet


            ' Loads the signed-in user's row by the ID held in session; Rows(0) assumes the query
            ' returns at least one row and throws if it returns none.
            dsUser = dh.Get_Tabledata("Select * from web_user where eintragnr=" & _
                                      Session("UserID").ToString(), False, True)


            txtBenutzername.Text = CType(dsUser.Tables(0).Rows(0).Item("Username"), String)
            txtEMail.Text = CType(dsUser.Tables(0).Rows(0).Item("Email"), String)

        End If
    End Sub
    ''' <summary>
    ''' The username is valid only when no other account (a row with a different eintragnr) already
    ''' uses it, so keeping one's own name passes; single quotes are doubled before the name goes
    ''' into the SQL text.
    ''' </summary>
    Public Function Check_Userid(ByVal source As Object, ByVal args As ServerValidateEventArgs) Handles CV1.ServerValidate

        Dim dh As New clsDatahandling

        Dim dsusername As New DataSet

        dsusername = dh.Get_Tabledata("Select * from web_user where Username='" & txtBenutzername.Text.Replace("'", "''") & "' and eintragnr <> " & Session("UserID").ToString, False, True)

        If dsusername.Tables(0).Rows.Count > 0 Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If

    End Function
    ''' <summary>
    ''' Fails when the captcha control reports itself invalid, and then makes the summary visible so
    ''' the message appears.
    ''' </summary>
    Public Function Check_Captcha(ByVal source As Object, ByVal args As ServerValidateEventArgs)

        If Not RadCaptcha1.IsValid Then
            ValidationSummary1.Visible = True
            args.IsValid = False
        Else
            args.IsValid = True
        End If

    End Function

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        If Page.IsValid Then

            Dim dh As New clsDatahandling


            Try
                dh.UpdateTable("Web_User", "Username", txtBenutzername.Text, True, "eintragnr", CInt(Session("Userid")))
                ' An empty password box leaves the stored password unchanged.
                If txtPasswort.Text <> "" Then
                    dh.UpdateTable("Web_User", "Passwort", txtPasswort.Text, True, "eintragnr", CInt(Session("Userid")))
                End If
                dh.UpdateTable("Web_User", "EMail", txtEMail.Text, True, "eintragnr", CInt(Session("Userid")))

                ' The change time is stored as the string form of Now, so its format follows the
                ' server's current culture.
                dh.UpdateTable("Web_User", "Mutiert_am", CStr(Now()), True, "eintragnr", CInt(Session("Userid")))

                dh.UpdateTable("Web_User", "Mutierer", CStr(Session("Userid")), False, "Eintragnr", CInt(Session("Userid")))

                Response.Redirect("~/User/Bestaetigung_Kontoinformationen.aspx")

            Catch ex As Exception
                ' A validator that starts out invalid is added to the page, so the summary lists
                ' the save error alongside the ordinary validation messages.
                Dim cvFehler As New CustomValidator
                cvFehler.IsValid = False
                cvFehler.ValidationGroup = ValidationSummary1.ValidationGroup
                cvFehler.ErrorMessage = "Die Kontoinformationen konnten nicht gespeichert werden."
                Page.Validators.Add(cvFehler)
                ValidationSummary1.Visible = True
            End Try

        End If

    End Sub
End Class
