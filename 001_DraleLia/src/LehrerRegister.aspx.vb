Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Web.Configuration

''' <summary>
''' Registers a new teacher account from this form. The click handler inserts a web_lehrer row and
''' writes each form field into it by the new lehrernr. It then creates a linked Web_User with a
''' random verification code and emails an activation link built from a stored mail template.
''' Finally it redirects to the confirmation page. Check_Userid is a server validator that rejects a
''' user name already present in web_user, so btnRegister_Click only proceeds once validation
''' passes.
''' </summary>
Public Class LehrerRegister
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        txtAnredea.Focus()
        ' Pressing Enter anywhere in the form submits through btnRegister.
        Me.Form.DefaultButton = Me.btnRegister.UniqueID
    End Sub

    Protected Sub btnRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        ' Server validators such as Check_Userid have already set IsValid, so a taken user name
        ' stops registration here before any row is written.
        If Me.Page.IsValid = False Then Exit Sub
        Dim blnTrue As Boolean
        Dim newlehrernr As Integer
        Dim cp As New clsDatahandling
        ' newlehrernr is the key that every following UpdateTable call uses to fill the new row
        ' column by column.
        blnTrue = cp.Insert_Lehrer(newlehrernr)
        If blnTrue = True Then
            '    'hier checken wenn neue Person kommt
            cp.UpdateTable("web_lehrer", "Anrede", Me.txtAnredea.SelectedValue, True, "lehrernr", newlehrernr)
            cp.UpdateTable("web_lehrer", "Name", Me.txtName.Text, True, "lehrernr", newlehrernr)
            cp.UpdateTable("web_lehrer", "Vorname", Me.txtVorname.Text, True, "lehrernr", newlehrernr)
            cp.UpdateTable("web_lehrer", "Schulhausnr", Me.RadComboBox1.SelectedValue, False, "lehrernr", newlehrernr)
            cp.UpdateTable("web_lehrer", "natel", Me.txtNatel.Text, True, "lehrernr", newlehrernr)
            cp.UpdateTable("web_lehrer", "Telefon", Me.txtTelefon.Text, True, "lehrernr", newlehrernr)
            cp.UpdateTable("web_lehrer", "EMail", Me.txtEMail.Text, True, "lehrernr", newlehrernr)
        Else
            Exit Sub
        End If
        cp.Insert_Web_User(Me.txtUserName.Text, Me.txtPasswort1.Text, 3, 0, newlehrernr)
        ' The Eintragnr of the user just inserted is taken as Get_LastKey minus one.
        Dim lng As Integer = cp.Get_LastKey("Web_User", "Eintragnr") - 1
        Dim KennzVerify As Integer = 1
        Dim strVerifystring As String = CreateVerifyString("abcdefghijklmnopqrstuvwxyz0123456789", 46)
        cp.UpdateTable("Web_User", "VerifyString", strVerifystring, True, "Eintragnr", lng)
        cp.UpdateTable("Web_User", "EMail", Me.txtEMail.Text, True, "Eintragnr", lng)
        'Hier die Mail lesen
        Dim ds As New DataSet
        ' Mail template row nreintrag=1 supplies Betreff and Inhalt, whose placeholders are
        ' replaced below.
        ds = cp.Get_Tabledata("Select * from Web_MailTexte where nreintrag=1", False, True)
        Dim strMailText As String = ds.Tables(0).Rows(0).Item("Inhalt")
        strMailText = strMailText.Replace("[Weblink]", WebConfigurationManager.AppSettings("WebSite"))
        ' The activation link carries the verification code in the query string.
        strMailText = strMailText.Replace("[RegisterLink]", WebConfigurationManager.AppSettings("WebSite") & "/user/RegisterBestaetigung.aspx?fnkt=Aktivierung&Code=" & strVerifystring)
        Dim sendmail As New clsSendMail
        Call clsSendMail.SendMailMessage("", Me.txtEMail.Text, "", "", ds.Tables(0).Rows(0).Item("Betreff").ToString, strMailText)
        Response.Redirect("~/user/registerbestaetigung.aspx?fnkt=Bestaetigung")
    End Sub

    Function Check_Userid(ByVal source As Object, ByVal args As ServerValidateEventArgs) Handles CV1.ServerValidate
        Dim cp As New clsDatahandling
        Dim ds As New DataSet
        ' Apostrophes are doubled so the name stays inside the SQL string literal.
        ds = cp.Get_Tabledata("Select * from web_user where Username='" & Me.txtUserName.Text.Replace("'", "''") & "'", False, True)
        If ds.Tables(0).Rows.Count > 0 Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Function

    Private Shared Function CreateVerifyString(ByVal allowedChars As String, ByVal length As Integer) As String
        Dim result As New System.Text.StringBuilder(length)
        Dim buffer(0) As Byte
        ' Example: with 36 allowed characters, 256 Mod 36 is 4, so limit is 252. Bytes 252 to 255
        ' are discarded, so each character maps to exactly seven byte values.
        Dim limit As Integer = 256 - (256 Mod allowedChars.Length)
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            While result.Length < length
                rng.GetBytes(buffer)
                ' Example: byte 40 gives 40 Mod 36 = 4, which is "e".
                If buffer(0) < limit Then result.Append(allowedChars(buffer(0) Mod allowedChars.Length))
            End While
        End Using
        Return result.ToString()
    End Function

    Function Check_Captcha(ByVal source As Object, ByVal args As ServerValidateEventArgs)
        ' The result follows the captcha control's own validation.
        If Me.RadCaptcha1.IsValid = False Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Function
End Class
