' Builds an HTML, UTF-8 mail message from an EmailOptions set and sends it through the SMTP client
' from the application settings. The options come either from the settings defaults or from the
' caller. With a debugger attached the send is synchronous, so failures throw to the caller.
' Otherwise it is asynchronous, and the message and client are disposed when it completes.
Imports System.Net.Mail
Imports System.Text

Public Class EmailSender

    Public Property Options As EmailOptions

    Public Sub New()
        Options = MyAppSettings.OtherOptions.DefaultEmailOptions
    End Sub

    Public Sub New(ByVal emailopt As EmailOptions)
        Options = emailopt
    End Sub

    Public Sub SendMail(ByVal Subject As String, ByVal Body As String, ByVal filesAttached As String())

        Dim mail As New MailMessage

        ' From is left unset when the configured address is empty.
        If Options.EmailAddressFrom <> "" Then mail.From = New MailAddress(Options.EmailAddressFrom)

        ' A Nothing list of recipients is skipped. Each entry is added as given.
        If Not Options.EmailAddressTo Is Nothing Then
            For Each s As String In Options.EmailAddressTo
                mail.To.Add(s)
            Next
        End If

        If Not Options.EmailAddressCC Is Nothing Then
            For Each s As String In Options.EmailAddressCC
                mail.CC.Add(s)
            Next
        End If

        If Not Options.EmailAddressBCC Is Nothing Then
            For Each s As String In Options.EmailAddressBCC
                mail.Bcc.Add(s)
            Next
        End If

        mail.Subject = Subject
        mail.IsBodyHtml = True
        mail.Body = Body
        mail.BodyEncoding = Encoding.UTF8

        If filesAttached IsNot Nothing Then
            ' Each entry is treated as the path of a file to attach.
            For Each s As String In filesAttached
                Dim attachment As Attachment
                attachment = New Attachment(s)
                mail.Attachments.Add(attachment)
            Next
        End If

        Dim smtp As SmtpClient = MyAppSettings.OtherOptions.SMTP.GetSmtpClient

        If System.Diagnostics.Debugger.IsAttached() Then
            Try
                smtp.Send(mail)
            Finally
                mail.Dispose()
                smtp.Dispose()
            End Try
        Else
            ' The handler captures mail and smtp so both stay alive until the background send
            ' ends. It frees them whether the send succeeded, failed or was cancelled.
            AddHandler smtp.SendCompleted, Sub(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
                                               mail.Dispose()
                                               smtp.Dispose()
                                           End Sub
            ' If SendAsync throws at once, the cleanup runs here and the exception is rethrown.
            Try
                smtp.SendAsync(mail, Nothing)
            Catch
                mail.Dispose()
                smtp.Dispose()
                Throw
            End Try
        End If
    End Sub
End Class
