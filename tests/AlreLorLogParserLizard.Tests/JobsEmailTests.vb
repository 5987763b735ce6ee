Imports AlreLor.LogParserLizard

''' <summary>
''' A run's saved file is e-mailed with the default e-mail options through the SMTP server the options
''' name: Python's debugging SMTP server (Debian's python3.11) that the test starts on 127.0.0.1.
''' </summary>
<Collection("Jobs")>
Public Class JobsEmailTests

    <Fact>
    Public Sub SavedReportIsEmailedThroughLocalSmtpServer()
        Dim port = JobsSetup.FreePort()
        Dim received As New Text.StringBuilder()
        Dim start As New ProcessStartInfo("python3", $"-W ignore -u -m smtpd -n -c DebuggingServer 127.0.0.1:{port}") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' CI sets PYTHONHOME for the agents' embedded Python; Debian's python3 finds its own modules without it.
        start.EnvironmentVariables.Remove("PYTHONHOME")
        Dim server = Process.Start(start)
        AddHandler server.OutputDataReceived, Sub(s, e)
                                                  SyncLock received
                                                      received.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        server.BeginOutputReadLine()
        JobsSetup.Root() ' the program's settings are those of the test's user folder from here on
        Dim options = MyAppSettings.OtherOptions
        Try
            Assert.True(JobsSetup.WaitFor(Function() JobsSetup.Listening(port), 30, answer:=False), "SMTP server did not start")
            options.SMTP.Host = "127.0.0.1"
            options.SMTP.Port = port
            ' Mono has no default (Windows) credentials.
            options.SMTP.UseDefaultCredentials = False
            options.DefaultEmailOptions.EmailAddressFrom = "lpl@localhost"
            options.DefaultEmailOptions.EmailAddressTo = {"ops@localhost"}
            JobsQueryTests.ExportRun("mail", RunQueryParameters.RunQueryParametersFlags.SaveToCSV Or RunQueryParameters.RunQueryParametersFlags.SendEmail)
            Dim text = Function() As String
                           SyncLock received
                               Return received.ToString()
                           End SyncLock
                       End Function
            Assert.True(JobsSetup.WaitFor(Function() text().Contains("END MESSAGE"), 30, answer:=False), "no message received: " & text())
            Assert.Contains("To: ops@localhost", text())
            Assert.Contains("Subject: LPL Auto Email: New Query 1", text())
            Assert.Contains("filename=sq.csv", text())
        Finally
            options.SMTP.Host = ""
            server.Kill()
            server.WaitForExit()
        End Try
    End Sub
End Class
