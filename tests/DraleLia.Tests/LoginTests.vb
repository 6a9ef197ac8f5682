''' <summary>
''' Drives the login box of the start page over HTTP. A wrong password shows the error and leaves a
''' failed lastlogin row as the newest by id, and the right one shows the admin with the assignment
''' page in the menu. Logging out removes every administration link. The three submits must run in
''' this order on one WebApp, whose cookies carry the session from step to step.
''' </summary>
Public Class LoginTests
    <Fact>
    Public Sub Admin_logs_in_and_out_and_a_wrong_password_is_refused_and_recorded()
        Dim web As New WebApp()
        web.Get("Default.aspx")
        Assert.Contains("Willkommen", web.Html)

        web.Submit(New Dictionary(Of String, String) From {{"txtBenutzername", "admin"}, {"txtPasswort", "falsch"}}, "RadButton1")
        Assert.Contains("Kombination Benutzer/Passwort ungültig", web.Html)
        Dim db As New DraleLia.clsDatahandling()
        Dim last = db.Get_Tabledata("select top 1 * from lastlogin order by id desc", False, True).Tables(0).Rows(0)
        Assert.Equal("admin", last("userid"))
        Assert.Equal(False, last("login_erfolgreich"))

        web.Submit(New Dictionary(Of String, String) From {{"txtBenutzername", "admin"}, {"txtPasswort", "admin"}}, "RadButton1")
        Assert.Contains("Angemeldet als admin", web.Html)
        Assert.Contains("Administration/Zuteilung.aspx", web.Html)

        web.Submit(button:="RadButton2")
        Assert.Contains("Nicht angemeldet", web.Html)
        Assert.DoesNotContain("Administration/", web.Html)
    End Sub
End Class
