Imports System.Web.Configuration
Imports System.Net.Mail
Public Class clsSendMail
    ''' <summary>
    ''' Sends one HTML mail; an empty sender falls back to the MailAbsender app setting, and the
    ''' SMTP server comes from the default SmtpClient configuration.
    ''' </summary>
    Public Shared Sub SendMailMessage(ByVal from As String, ByVal recepient As String,
                             ByVal bcc As String, ByVal cc As String,
                             ByVal subject As String, ByVal body As String)
        Dim absender As String = WebConfigurationManager.AppSettings("MailAbsender")

        Using mailMessage As New System.Net.Mail.MailMessage()

            If from = "" Then
                mailMessage.From = New System.Net.Mail.MailAddress(absender)
            Else
                mailMessage.From = New System.Net.Mail.MailAddress(from)
            End If


            ' The recipient is not checked, so an empty or malformed address throws from
            ' MailAddress before anything is sent.
            mailMessage.[To].Add(New System.Net.Mail.MailAddress(recepient))
            ' Nothing or an empty string skips the Bcc or CC field, and each field takes just one
            ' address.
            If bcc IsNot Nothing And bcc <> String.Empty Then
                mailMessage.Bcc.Add(New System.Net.Mail.MailAddress(bcc))
            End If

            If cc IsNot Nothing And cc <> String.Empty Then
                mailMessage.CC.Add(New System.Net.Mail.MailAddress(cc))
            End If

            mailMessage.Subject = subject

            mailMessage.Body = body

            mailMessage.IsBodyHtml = True

            mailMessage.Priority = System.Net.Mail.MailPriority.Normal

            ' Both Using blocks release the connection and message after sending, while any SMTP
            ' failure propagates to the caller.
            Using smtpClient As New System.Net.Mail.SmtpClient()

                smtpClient.Send(mailMessage)
            End Using
        End Using


    End Sub
    Public Shared Sub Send()
        ' Sends a fixed plain-text test message between two fixed addresses using the configured
        ' SMTP settings.
        Dim ml As New MailMessage("sender@mailhost.example", "info@recipient.example")
        ml.Subject = "Hallo"

        ml.Body = "Ich bin ein Test"

        ml.IsBodyHtml = False
        Dim smtpClient As New SmtpClient()

        smtpClient.Send(ml)
    End Sub
End Class
