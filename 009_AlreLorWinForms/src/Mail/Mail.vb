Namespace Mail
    Public Class Email
        Public Property Subject As String
        Public Property Body As String
        Public ReadOnly Property [To] As New List(Of String)
        Public ReadOnly Property CC As New List(Of String)
        Public ReadOnly Property BCC As New List(Of String)
        Public ReadOnly Property Attachments As New List(Of String)

        ''' <summary>
        ''' The path is appended as it is, so duplicates are kept and nothing checks that the file
        ''' exists.
        ''' </summary>
        Public Sub AddAttachmet(path As String)
            Attachments.Add(path)
        End Sub
    End Class

    Public Interface IEmailClient
        Sub ShowEmailClient(email As Email)
    End Interface

    ''' <summary>Opens the system's default e-mail client through a mailto: link (which carries no attachments).</summary>
    Public Class MailToEmailClient
        Implements IEmailClient

        ''' <summary>
        ''' To addresses are joined with commas and left unescaped. CC and BCC appear only when
        ''' non-empty, subject and body always appear, and Attachments is never read. For example,
        ''' To a@x with subject Hi there gives mailto:a@x?subject=Hi%20there&amp;body=.
        ''' </summary>
        Public Shared Function BuildMailTo(email As Email) As String
            Dim args As New List(Of String)
            If email.CC.Count > 0 Then args.Add("cc=" & Uri.EscapeDataString(String.Join(",", email.CC)))
            If email.BCC.Count > 0 Then args.Add("bcc=" & Uri.EscapeDataString(String.Join(",", email.BCC)))
            args.Add("subject=" & Uri.EscapeDataString(If(email.Subject, "")))
            args.Add("body=" & Uri.EscapeDataString(If(email.Body, "")))
            Return "mailto:" & String.Join(",", email.To) & "?" & String.Join("&", args)
        End Function

        Public Sub ShowEmailClient(email As Email) Implements IEmailClient.ShowEmailClient
            Process.Start(BuildMailTo(email))
        End Sub
    End Class

    Public Class EmailClientFactory
        ''' <summary>
        ''' This always returns a new MailToEmailClient, so every client created here leaves
        ''' attachments out.
        ''' </summary>
        Public Function CreateEmailClient() As IEmailClient
            Return New MailToEmailClient()
        End Function
    End Class
End Namespace
