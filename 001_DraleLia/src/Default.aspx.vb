Imports System.Data.SqlClient
Imports System.Drawing
Imports Telerik.Web.UI
Imports System.Web.Caching
Imports System.Web.Configuration
Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included. A logout request clears the login, admin and menu
    ''' state first, so the login check below sees the user as logged out within the same request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session("RegisterAsCompany") = "False"
        Panel1a.Visible = False
        If Request.QueryString("Fnkt") = "Logout" Then
            Session("LogedIn") = "False"
            Session("Menuhandler") = 0
            Session("Admin") = "False"
            Panel1a.Visible = False
        End If
        ' Only the exact string "True" counts as logged in; the lock paths in the login handler
        ' store "false", which also fails this test.
        If Session("LogedIn") = "True" Then
            Panel1.Visible = False
            Panel1a.Visible = True
            Label3.Text = Server.HtmlEncode(CStr(Session("Username")))
        End If
        ' Settings are read by number. An empty option 16 or 17 hides its link; otherwise the
        ' value becomes the link's URL and opens in a new window.
        Dim oDataHandling As New clsDatahandling
        Label2.Text = oDataHandling.Get_Option(7)
        lbltitle.Text = oDataHandling.Get_Option(21)
        If oDataHandling.Get_Option(16) = "" Then
            LnkFirmen.Visible = False
        Else
            LnkFirmen.Visible = True
            LnkFirmen.NavigateUrl = oDataHandling.Get_Option(16)
            LnkFirmen.Target = "_blank"
        End If
        If oDataHandling.Get_Option(17) = "" Then
            lnkLehrer.Visible = False
        Else
            lnkLehrer.Visible = True
            lnkLehrer.NavigateUrl = oDataHandling.Get_Option(17)
            lnkLehrer.Target = "_blank"
        End If
        ' Options 10 and 11 are compared to "JA" ignoring case. With both set, the label gets two
        ' dash-prefixed lines joined by <br>; with neither set, it is cleared.
        Dim strMessage As String = ""
        If UCase(oDataHandling.Get_Option(10)) = "JA" Then
            strMessage = "Firmenbereich gesperrt"
        End If
        If UCase(oDataHandling.Get_Option(11)) = "JA" Then
            If strMessage <> "" Then
                strMessage = "- " & strMessage & "<br>" & "- Lehrerbereich gesperrt"
            Else
                strMessage = "Lehrerbereich gesperrt"
            End If
        End If
        Label4.Text = strMessage
    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click
        Dim oDatahandling As New clsDatahandling
        Dim Benutzernummer As Integer

        ' A negative result means the login was rejected; any other value is the user number kept
        ' in session.
        Benutzernummer = oDatahandling.Check_User(txtBenutzername.Text, txtPasswort.Text)

        If Benutzernummer < 0 Then
            lblErrormessage.Text = "Benutzer unbekannt, Kombination Benutzer/Passwort ungültig oder Benutzerprofil noch nicht aktiviert."
            ' Every attempt is logged with the typed name and a 0/1 success flag. Single quotes
            ' are doubled to stay inside the SQL literal, so O'Neil is stored as O''Neil.
            oDatahandling.Run_Statement("Insert LastLogin (userid,login_erfolgreich) values ('" & _
            Replace(txtBenutzername.Text.ToString, "'", "''") & "',0)")
        Else
            oDatahandling.Run_Statement("Insert LastLogin (userid,login_erfolgreich) values ('" & _
            Replace(txtBenutzername.Text.ToString, "'", "''") & "',1)")
            Session("UserID") = Benutzernummer
            Session("LogedIn") = "True"
            Session("username") = txtBenutzername.Text
            Dim oTable_User As New DataTable
            Session("Admin") = "False"
            ' Only the first returned row is read; a UserType of 1 grants admin.
            oTable_User = oDatahandling.Get_UserUsertype(Benutzernummer)
            If oTable_User.Rows(0).Item("UserType") = 1 Then
                Session("Admin") = "True"
            End If
            ' A user with neither a company nor a teacher number is treated as administrator and
            ' sent back to this page, which then shows the logged-in panel.
            If oTable_User.Rows(0).Item("Firmanr") = 0 And _
                oTable_User.Rows(0).Item("Lehrernr") = 0 Then
                Session("Menuhandler") = 9   'Admin
                Session("Admin") = "True"
                Response.Redirect("~/default.aspx")
                Exit Sub
            End If
            ' The lock is checked after the session was already filled, so a locked user's UserID
            ' is removed and LogedIn reset before the alert is shown.
            If oTable_User.Rows(0).Item("Firmanr") > 0 Then
                If UCase(oDatahandling.Get_Option(10)) = "JA" Then
                    Show_Message(1, "Der Firmenbereich ist z.Zt. gesperrt.")
                    Session("UserID") = Nothing
                    Session("LogedIn") = "false"
                    Exit Sub
                End If
                Session("Firmanr") = oTable_User.Rows(0).Item("Firmanr")
                Session("Menuhandler") = 2  'Firma
                ' Response.Redirect ends the response, so a company user never reaches the teacher
                ' branch below.
                If Firma_Aktuell() Then
                    Response.Redirect("~/firmen/firmendaten1.aspx")
                Else
                    Response.Redirect("~/firmen/firmenaktualisierung.aspx")
                End If
            End If
            If oTable_User.Rows(0).Item("Lehrernr") > 0 Then
                If UCase(oDatahandling.Get_Option(11)) = "JA" Then
                    Show_Message(1, "Der Lehrerbereich ist z.Zt. gesperrt.")
                    Session("UserID") = Nothing
                    Session("LogedIn") = "false"
                    Exit Sub
                End If
                ' Teachers are routed to their master data page with menu state 3.
                Session("Lehrer") = oTable_User.Rows(0).Item("Lehrernr")
                Session("Menuhandler") = 3
                Response.Redirect("~/Lehrer/Stammdaten.aspx")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the Aktuell flag of the company held in Session("Firmanr"). Any failure reading it,
    ''' such as no row or an unconvertible value, yields True, which sends the user to the data page
    ''' rather than the update page.
    ''' </summary>
    Protected Function Firma_Aktuell() As Boolean
        Dim oDataHandling As New clsDatahandling
        Dim oTableFirma As New DataTable
        oTableFirma = oDataHandling.Get_Firma(Session("Firmanr"))
        Try
            Firma_Aktuell = oTableFirma.Rows(0).Item("Aktuell")
        Catch ex As Exception
            Firma_Aktuell = True
        End Try

    End Function
    Protected Sub RadButton2_Click(sender As Object, e As EventArgs) Handles RadButton2.Click
        ' The query string lookup ignores case, so "fnkt" here matches the "Fnkt" test in
        ' Page_Load.
        Response.Redirect("~/Default.aspx?fnkt=Logout")
    End Sub
    ''' <summary>
    ''' Type 1 shows a plain error alert. Type 2 adds the alertCallBackFnError client callback.
    ''' Types 3 and 4 open confirm dialogs handled by client callbacks. Any other type shows
    ''' nothing.
    ''' </summary>
    Protected Sub Show_Message(ByVal type As Integer, ByVal meldung As String)
        Dim image As String
        Select Case type
            Case 1
                image = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Error.png"
                RadWindowManager1.RadAlert(meldung, 330, 100, "Fehler", Nothing, image)
            Case 2
                image = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
                RadWindowManager1.RadAlert(meldung, 330, 100, "Fehler", "alertCallBackFnError", image)
            Case 3
                image = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
                RadWindowManager1.RadConfirm(meldung, "ConfirmCallBackFn", 330, 100, Nothing, "Schüler löschen?")
            Case 4
                image = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
                RadWindowManager1.RadConfirm(meldung, "ConfirmCallBackFn1", 330, 100, Nothing, "Schülerdaten?")
        End Select
    End Sub


End Class
