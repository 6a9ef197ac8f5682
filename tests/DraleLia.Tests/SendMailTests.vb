''' <summary>
''' Sends a mail through clsSendMail with an empty sender. The single mail that arrives for the
''' recipient must show the configured From address, the subject and an HTML content type. Single
''' fails if none or several arrived.
''' </summary>
Public Class SendMailTests
    <Fact>
    Public Sub Mail_without_sender_goes_out_from_the_configured_address()
        Dim since = DateTime.UtcNow.AddSeconds(-1)

        DraleLia.clsSendMail.SendMailMessage("", "firma@betrieb.example", "", "", "Aktivierung", "<p>Ihr Code: 4711</p>")

        Dim mail = MailsSince(since).Single(Function(m) m.Contains("To: firma@betrieb.example"))
        Assert.Contains("From: lehrstellen@schule.example", mail)
        Assert.Contains("Subject: Aktivierung", mail)
        Assert.Contains("text/html", mail)
    End Sub
End Class
