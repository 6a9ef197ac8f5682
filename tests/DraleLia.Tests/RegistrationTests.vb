Imports System.Text.RegularExpressions

Public Class RegistrationTests
    ''' <summary>The body of the newest mail to <paramref name="address"/> since <paramref name="since"/>.</summary>
    Private Shared Function MailTo(address As String, since As DateTime) As String
        ' MailsSince orders oldest first, so Last takes the newest matching mail; it throws if
        ' none arrived.
        Return MailBody(MailsSince(since).Last(Function(m) m.Contains("To: " & address)))
    End Function

    Private Shared Sub Activate(web As WebApp, address As String, since As DateTime)
        ' The link may sit in HTML with &amp; between its parameters, so the match allows it and
        ' then restores a plain &.
        Dim link = Regex.Match(MailTo(address, since), "http://[^""<\s]*fnkt=Aktivierung&(amp;)?Code=\w+").Value.Replace("&amp;", "&")
        ' Only the part from "user/" on is kept and resolved against BaseUrl, whatever host the
        ' mail names; the +1 drops the leading slash.
        web.Get(link.Substring(link.IndexOf("/user/") + 1))
        Assert.Contains("Ihr Benutzerkonto ist aktiviert", web.Html)
    End Sub

    Private Shared Sub LogIn(web As WebApp, user As String, password As String)
        ' Logging out first ends any earlier session and brings back the login form that the
        ' submit fills.
        web.Get("Default.aspx?fnkt=Logout")
        web.Submit(Fields("txtBenutzername", user, "txtPasswort", password), "RadButton1")
    End Sub

    <Fact>
    Public Sub Company_registers_activates_by_the_mailed_link_and_logs_in()
        ' Ticks make the user name unique, since registrations stay in the database between runs.
        Dim user = "firma" & DateTime.Now.Ticks
        Dim since = DateTime.UtcNow.AddSeconds(-1)
        Dim web As New WebApp()
        web.Get("Firmen/Firmendaten1.aspx?RegisterAsCompany=True")
        web.Submit(Fields("txtNameZ1", "Muster AG", "txtStrasse", "Hauptstrasse 1", "txtPLZ", "8000", "txtOrt", "Zürich",
                          "txtEmail", "info@muster.example", "txtname", "Muster", "txtVorname", "Anna", "txtUsername", user,
                          "txtPasswort1", "geheim1", "txtPasswort2", "geheim1", "txtUserEmail", user & "@muster.example",
                          "RadCaptcha1_code", web.CaptchaCode()), "btnRegister")
        Assert.Contains("Vielen Dank für Ihre Registrierung", web.Html)
        Activate(web, user & "@muster.example", since)

        LogIn(web, user, "geheim1")
        ' After login a company lands on its data page.
        Assert.Equal("/firmen/firmendaten1.aspx", web.Url.AbsolutePath.ToLower())
    End Sub

    <Fact>
    Public Sub Registration_is_refused_for_a_wrong_captcha_and_a_taken_user_name()
        Dim web As New WebApp()
        web.Get("Lehrer/LehrerRegister.aspx")
        Dim form = Fields("txtName", "Meier", "txtVorname", "Eva", "txtEMail", "eva@schule.example", "txtUserName", "admin",
                          "txtPasswort1", "geheim1", "txtPasswort2", "geheim1", "RadCaptcha1_code", web.CaptchaCode())
        web.Submit(form, "btnRegister")
        Assert.Contains("Der Benutzername ist schon vergeben.", web.Html)

        form("txtUserName") = "eva" & DateTime.Now.Ticks
        form("RadCaptcha1_code") = "XXXXX"
        web.Submit(form, "btnRegister")
        Assert.Contains("Der Sicherheitscode ist falsch.", web.Html)
        Assert.Contains("LehrerRegister.aspx", web.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub Teacher_registers_gets_a_new_password_by_mail_and_changes_the_account()
        Dim user = "lehrer" & DateTime.Now.Ticks, address = user & "@schule.example"
        Dim since = DateTime.UtcNow.AddSeconds(-1)
        Dim web As New WebApp()
        web.Get("Lehrer/LehrerRegister.aspx")
        web.Submit(Fields("txtName", "Meier", "txtVorname", "Eva", "txtEMail", address, "txtUserName", user,
                          "txtPasswort1", "geheim1", "txtPasswort2", "geheim1", "RadCaptcha1_code", web.CaptchaCode()), "btnRegister")
        Assert.Contains("Vielen Dank für Ihre Registrierung", web.Html)
        Activate(web, address, since)

        ' A new start time keeps the activation mail out of MailTo.
        since = DateTime.UtcNow.AddSeconds(-1)
        web.Get("User/NewPassword.aspx")
        web.Submit(Fields("txtBenutzername", user, "txtEmail", address, "RadCaptcha1_code", web.CaptchaCode()), "RadButton1")
        ' The mail must carry the account's current password.
        Assert.Contains("Passwort: geheim1", MailTo(address, since))
        web.Submit(Fields("txtBenutzername", user, "txtPasswort", "geheim1"), "RadButton1")
        Assert.Equal("/lehrer/stammdaten.aspx", web.Url.AbsolutePath.ToLower())

        web.Get("User/KontoInformationen.aspx")
        ' The account page must not show the password.
        Assert.DoesNotContain("geheim1", web.Html)
        ' Name and password both change here, and the login below must succeed with the new pair
        ' only.
        web.Submit(Fields("txtBenutzername", user & "x", "txtPasswort", "neues1", "txtPasswort1", "neues1",
                          "txtEMail", address, "RadCaptcha1_code", web.CaptchaCode()), "btnSave")
        Assert.Contains("Ihre Kontoinformationen wurden gespeichert", web.Html)

        LogIn(web, user & "x", "neues1")
        Assert.Equal("/lehrer/stammdaten.aspx", web.Url.AbsolutePath.ToLower())
    End Sub
End Class
