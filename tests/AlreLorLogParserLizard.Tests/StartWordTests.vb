Imports System.Text.RegularExpressions

''' <summary>
''' Each single-word start opens its window. Main reads the word from the process's own command line, so the
''' program runs as a process of its own on the tests' display, for a fresh user (JobsSetup.FreshUser);
''' the new top-level window's title is read from the X server (xwininfo) and the process is then ended.
''' </summary>
Public Class StartWordTests

    ''' <summary>Top-level windows as "id title".</summary>
    Private Shared Function Windows() As List(Of String)
        Using x = Process.Start(New ProcessStartInfo("xwininfo", "-root -children") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return Regex.Matches(x.StandardOutput.ReadToEnd(), "^\s*(0x[0-9a-f]+) ""(.*)"":", RegexOptions.Multiline).Cast(Of Match)().Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value).ToList()
        End Using
    End Function

    <Theory>
    <InlineData("quickquery", "New Query")>
    <InlineData("createconnectionstring", "Connection Properties")>
    <InlineData("texteditor", "Open")>
    <InlineData("wysiwygreportdesigner", "WYSIWYG Report Designer")>
    <InlineData("dashboardviewer", "Dashboard Viewer")>
    <InlineData("regexbuilder", "Regular expression builder")>
    <InlineData("notes", "Notes")>
    Public Sub SingleWordStartOpensItsWindow(word As String, title As String)
        Dim home = Path.Combine(Path.GetTempPath(), "lplw_" & Guid.NewGuid().ToString("N"))
        JobsSetup.FreshUser(home)
        Dim start As New ProcessStartInfo("mono", "LogParserLizard.exe " & word) With {.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False}
        start.EnvironmentVariables("HOME") = home
        start.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(home, ".local", "share")
        Dim before = Windows()
        Using p = Process.Start(start)
            Try
                Assert.True(JobsSetup.WaitFor(Function() p.HasExited OrElse Windows().Except(before).Any(Function(w) w.Split({" "c}, 2)(1).StartsWith(title)), 60, answer:=False), "no window; " & String.Join(" | ", Windows().Except(before)))
                Assert.False(p.HasExited, "the program ended")
            Finally
                If Not p.HasExited Then p.Kill()
                p.WaitForExit()
                Directory.Delete(home, True)
            End Try
        End Using
    End Sub
End Class
