Imports System.Data

Public Class NewPasswordBestaetigung
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    ''' <summary>
    ''' Check_User returns a negative number when login fails, otherwise the user ID. That ID goes
    ''' into session and selects the type row that decides the menu and the landing page.
    ''' </summary>
    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click
        Dim myDatahandling As New clsDatahandling
        Dim i As Integer
        Dim Typ As DataTable

        'Abfrage obuser registriert ist

        i = myDatahandling.Check_User(txtBenutzername.Text, txtPasswort.Text)

        If (i < 0) Then
            lblErrorMessage.Text = "Benutzer unbekannt, Kombination Benutzer/Passwort ungültig oder Benutzerprofil noch nicht aktiviert."
        Else
            Session.Item("LogedIn") = "True"
            Session.Item("UserID") = i
            Session.Item("username") = txtBenutzername.Text
            Typ = New DataTable()
            Typ = myDatahandling.Get_UserUsertype(i)
            ' UserType 9 grants the Admin session flag.
            If (Typ.Rows(0).Item("UserType") = 9) Then
                Session.Item("Admin") = "True"
            End If
            ' A user with neither Firmanr nor Lehrernr gets Menuhandler 9 and Admin and goes to
            ' the default page.
            If ((Typ.Rows(0).Item("Firmanr") = 0) And (Typ.Rows(0).Item("Lehrernr") = 0)) Then
                Session.Item("Menuhandler") = 9
                Session.Item("Admin") = "True"

                Response.Redirect("~/default.aspx")
                Exit Sub
            End If
            ' Response.Redirect with only a URL ends the response, so the Lehrernr branch below
            ' runs only when Firmanr is not positive.
            If (Typ.Rows(0).Item("Firmanr") > 0) Then
                Session.Item("Firmanr") = Typ.Rows(0).Item("Firmanr")
                Session.Item("Menuhandler") = 2
                Response.Redirect("~/firmen/firmendaten1.aspx")
            End If
            If (Typ.Rows(0).Item("Lehrernr") > 0) Then
                Session.Item("Lehrer") = Typ.Rows(0).Item("Lehrernr")
                ' Menuhandler 3 marks the teacher menu, as 2 marks the company menu.
                Session.Item("Menuhandler") = 3
                Response.Redirect("~/Lehrer/Stammdaten.aspx")
            End If

        End If
    End Sub
End Class
