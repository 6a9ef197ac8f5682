Imports System.Security.Cryptography
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Shows a company record either as a self-registration form or as an edit form for the logged-in
''' company, chosen on first load by the session flag RegisterAsCompany. In registration mode,
''' btnRegister creates a Firma row, a Web_User and a contact person, then mails an activation link
''' that carries a random code. In edit mode, Page_Load reads the company whose number is in
''' Session("Firmanr"), and btnSave writes every field back to that row. Both save paths write one
''' column per UpdateTable call, keyed on Firmanr, and both first check Page.IsValid, which the
''' server validators feed.
''' </summary>
Public Class Firmendaten
    Inherits System.Web.UI.UserControl

    Dim rand As Random = New Random()
    ''' <summary>
    ''' Company number to load; it stays 0 unless the session says the user is logged in, so
    ''' Get_Firma receives 0 otherwise.
    ''' </summary>
    Dim Firmanr As Integer = 0

    ''' <summary>
    ''' Mode setup and field filling run only on the first request, so postbacks keep the user's
    ''' edits from view state instead of reloading them from the database.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then
            Try
                ' Registration mode shows the account, captcha and user e-mail inputs, enables
                ' RV6, RV7 and RV9, and leaves before any database read, since no company exists
                ' yet.
                If Session("RegisterAsCompany") = "True" Then
                    txtBemerkung.Visible = False
                    txtAusbildungBemerkung.Visible = False
                    txtAusbildungsstandort.Visible = False
                    txtPasswort1.Visible = True
                    txtPasswort2.Visible = True
                    txtUsername.Visible = True
                    btnRegister.Visible = True
                    btnSave.Visible = False
                    RadCaptcha1.Visible = True
                    RadCaptcha1.Visible = True
                    lblCaptcha.Visible = True
                    RadCaptcha1.Visible = True
                    txtUserEmail.Visible = True
                    RV6.Enabled = True
                    RV7.Enabled = True
                    RV9.Enabled = True
                    txtNameZ1.Focus()
                    Label1.Visible = True
                    Label2.Visible = True
                    Label4.Visible = False
                    Label5.Visible = False
                    Label6.Visible = False
                    Label7.Visible = False
                    Label8.Visible = False
                    txtNameZ1.SelectionOnFocus = Telerik.Web.UI.SelectionOnFocus.SelectAll
                    Exit Sub
                End If
                If Session("LogedIn") = "True" Then
                    Firmanr = CType(Session("Firmanr"), Integer)
                End If

                txtNameZ1.Focus()
                txtPasswort1.Visible = False
                txtPasswort2.Visible = False
                txtUsername.Visible = False

                btnRegister.Visible = False
                btnSave.Visible = True
                RadCaptcha1.Visible = False
                RadCaptcha1.Visible = False
                lblCaptcha.Visible = False
                RadCaptcha1.Visible = False
                txtUserEmail.Visible = False
                RV6.Enabled = False
                RV7.Enabled = False
                RV9.Enabled = False
                Label1.Visible = False
                Label2.Visible = False

                Dim myDT As New DataTable
                Dim myDataHandler As New clsDatahandling

                ' The first row of Get_Firma fills the form; if no row comes back, Rows(0) throws
                ' and the empty Catch leaves the remaining fields unfilled.
                myDT = myDataHandler.Get_Firma(Firmanr)
                Dim dr As DataRow
                dr = myDT.Rows(0)

                txtNameZ1.Text = dr("NameZ1").ToString
                txtNameZ2.Text = dr("NameZ2").ToString

                txtAnredea.Text = dr("Anrede").ToString


                ' Text is set first and SelectedValue afterwards, so the control shows the stored
                ' salutation even when no list item matches it.
                txtAnredea.SelectedValue = dr("Anrede").ToString
                txtname.Text = dr("Name").ToString
                txtVorname.Text = dr("Vorname").ToString
                txtStrasse.Text = dr("Strasse").ToString
                txtPLZ.Text = dr("plz").ToString
                txtOrt.Text = dr("Ort").ToString
                txtTelefon.Text = dr("tel").ToString
                txtNatel.Text = dr("Natel").ToString
                txtTelefax.Text = dr("Fax").ToString
                txtEmail.Text = dr("email").ToString
                txtInternet.Text = dr("web").ToString
                txtBemerkung.Text = dr("Bemerkung").ToString
                txtAusbildungBemerkung.Text = dr("Ausbildungsbemerkung").ToString
                txtAusbildungsstandort.Text = dr("Ausbildungsstandort").ToString

            Catch
            End Try
        End If

    End Sub

    Protected Sub btnRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        ' Stops here if any validator failed, including the duplicate-username check in
        ' Check_Userid.
        If Me.Page.IsValid = False Then Exit Sub
        Dim Key_Firma As Integer
        Dim MailBody As String
        Dim myDataHandler As New clsDatahandling
        'Firmendaten erfassen
        Key_Firma = myDataHandler.Get_NewDBKey("Firma")
        If myDataHandler.Insert_Firma(Key_Firma) Then
            myDataHandler.UpdateTable("Firma", "NameZ1", txtNameZ1.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "NameZ2", txtNameZ2.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Strasse", txtStrasse.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "plz", txtPLZ.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "ort", txtOrt.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "tel", txtTelefon.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Natel", txtNatel.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "fax", txtTelefax.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "web", txtInternet.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "email", txtEmail.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "anrede", txtAnredea.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "name", txtname.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "vorname", txtVorname.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "mutiert_am", Now, True, "Firmanr", Key_Firma)
            ' The three note fields are hidden in registration mode, so they are stored as empty
            ' strings instead of being read from the controls.
            myDataHandler.UpdateTable("Firma", "Bemerkung", "", True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Ausbildungsstandort", "", True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Ausbildungsbemerkung", "", True, "Firmanr", Key_Firma)

        Else
            ' If the insert fails, no user, contact or mail is created.
            Exit Sub
        End If
        'Userid erfassen
        myDataHandler.Insert_Web_User(txtUsername.Text, txtPasswort1.Text, 2, Key_Firma, 0)
        ' The new user's Eintragnr is Get_LastKey minus one; the VerifyString and EMail updates
        ' below target this number, so they depend on it matching the row Insert_Web_User just
        ' added.
        Dim key_webUser As Integer = myDataHandler.Get_LastKey("Web_User", "Eintragnr") - 1
        'Ansprechpartner erfassen
        myDataHandler.Insert_Ansprechpartner(Key_Firma, txtname.Text, txtVorname.Text, txtTelefon.Text, txtEmail.Text, txtAnredea.SelectedValue)
        'sicherheitsschlüssel verfügbar

        Dim verificationCode As String
        ' Builds a 46-character code from a 36-symbol alphabet; it is stored in
        ' Web_User.VerifyString and placed in the activation link, which lets the confirmation
        ' page match the user.
        verificationCode = CreateVerificationCode("abcdefghijklmnopqrstuvwxyz" & "0123456789", 46)

        myDataHandler.UpdateTable("Web_User", "VerifyString", verificationCode, True, "Eintragnr", key_webUser)
        'Mail an User
        myDataHandler.UpdateTable("Web_User", "EMail", txtUserEmail.Text, True, "Eintragnr", key_webUser)

        Dim ds As New DataSet
        ' Mail template row nreintrag=1 supplies the subject (Betreff) and the body (Inhalt),
        ' whose [Weblink] and [RegisterLink] placeholders are replaced below.
        ds = myDataHandler.Get_Tabledata("Select * from Web_MailTexte where nreintrag=1", False, True)
        MailBody = ds.Tables(0).Rows(0).Item("Inhalt")

        MailBody = MailBody.Replace("[Weblink]", WebConfigurationManager.AppSettings("WebSite"))
        ' With WebSite set to a base URL B, the link becomes
        ' B/user/RegisterBestaetigung.aspx?fnkt=Aktivierung&Code= followed by the 46-character
        ' code.
        MailBody = MailBody.Replace("[RegisterLink]", WebConfigurationManager.AppSettings("WebSite") & "/user/RegisterBestaetigung.aspx?fnkt=Aktivierung&Code=" & verificationCode)

        Dim SendMail = New clsSendMail
        ' The recipient is txtUserEmail, the account address, not the company address in txtEmail.
        clsSendMail.SendMailMessage("", txtUserEmail.Text, "", "", ds.Tables(0).Rows(0)("Betreff").ToString, MailBody)


        ' The redirect ends the request only after the mail has been sent.
        Response.Redirect("~/user/registerbestaetigung.aspx?fnkt=Bestaetigung")

    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Me.Page.IsValid Then
            ' The key is read from the session again, not from the Firmanr field, because fields
            ' are reset on every request and Page_Load sets Firmanr only on first load.
            Dim Key_Firma As Integer = CType(Session("Firmanr"), Integer)
            Dim myDataHandler As New clsDatahandling
            myDataHandler.UpdateTable("Firma", "NameZ1", txtNameZ1.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "NameZ2", txtNameZ2.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Strasse", txtStrasse.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "plz", txtPLZ.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "ort", txtOrt.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "tel", txtTelefon.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Natel", txtNatel.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "fax", txtTelefax.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "web", txtInternet.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "email", txtEmail.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "anrede", txtAnredea.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "name", txtname.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "vorname", txtVorname.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "mutiert_am", Now, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Bemerkung", txtBemerkung.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Ausbildungsstandort", txtAusbildungsstandort.Text, True, "Firmanr", Key_Firma)
            myDataHandler.UpdateTable("Firma", "Ausbildungsbemerkung", txtAusbildungBemerkung.Text, True, "Firmanr", Key_Firma)
            Response.Redirect("~/firmen/Firmendaten1.aspx?Tab=2")
        End If

    End Sub

    ''' <summary>
    ''' Draws one cryptographically random byte at a time and maps it to a symbol, repeating until
    ''' length symbols are collected.
    ''' </summary>
    Private Shared Function CreateVerificationCode(ByVal alphabet As String, ByVal length As Integer) As String
        Dim sb As New System.Text.StringBuilder(length)
        Dim buffer(0) As Byte
        ' The rejection limit removes modulo bias: for 36 symbols, 256 Mod 36 = 4, so limit = 252;
        ' bytes 0..251 map to each symbol exactly 7 times, and bytes 252..255 are discarded. An
        ' empty alphabet would divide by zero here.
        Dim limit As Integer = 256 - (256 Mod alphabet.Length)
        Using rng As New RNGCryptoServiceProvider()
            While sb.Length < length
                rng.GetBytes(buffer)
                ' A rejected byte adds nothing, so the loop can run more than length times; a byte
                ' of 40 gives index 40 Mod 36 = 4, the letter e.
                If buffer(0) < limit Then
                    sb.Append(alphabet(buffer(0) Mod alphabet.Length))
                End If
            End While
        End Using
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Validator for CV1 accepts a username only if no web_user row already has it; single quotes
    ''' are doubled so a name like O'Neil stays inside the SQL string literal.
    ''' </summary>
    Public Function Check_Userid(source As Object, args As ServerValidateEventArgs) As Object Handles CV1.ServerValidate
        Dim myDataHandler As New clsDatahandling
        Dim ds As New DataSet
        ds = myDataHandler.Get_Tabledata("Select * from web_user where Username='" & txtUsername.Text.Replace("'", "''") & "'", False, True)

        If ds.Tables(0).Rows.Count > 0 Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Function

    ''' <summary>
    ''' Passes the captcha control's own result to a custom validator, so a wrong captcha makes
    ''' Page.IsValid false together with the other validators.
    ''' </summary>
    Public Function Check_Captcha(source As Object, args As ServerValidateEventArgs) As Object

        If RadCaptcha1.IsValid = False Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Function

    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As Telerik.Web.UI.AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest

    End Sub

    Protected Sub txtOrt_TextChanged(sender As Object, e As EventArgs) Handles txtOrt.TextChanged
    End Sub

    Protected Sub txtNameZ3_TextChanged(sender As Object, e As EventArgs) Handles txtNameZ2.TextChanged
    End Sub
End Class
