Imports System.Threading
Imports AlreLor.LogParserLizard

''' <summary>
''' A fresh user's jobs with the starting files the first start copies: a RegEx log query with the
''' reader's default pattern (the shipped grok aliases), REGEXP in SQLite and, once the trial has ended, registering
''' from the program's start.
''' </summary>
<Collection("Jobs")>
Public Class JobsFreshUserTests

    Private Shared Function Query(text As String) As DataTable
        Return JobsQueryTests.RunInNewQueryWindow(DataFactory.InputTypes.SQLite, text).Tables.Cast(Of DataTable)().Last()
    End Function

    <Fact>
    Public Sub RegexReaderWithItsDefaultPatternReturnsMultiLineRecords()
        Dim log = Path.Combine(JobsSetup.Root(), "app.log")
        File.WriteAllLines(log, {"2024-01-02 10:11:12,345 120 [5] INFO Worker (null) - started", "2024-01-02 10:11:13,001 776 [7] ERROR Worker (null) - failed", "System.Exception: boom", "   at Job.Run()"})
        Dim t = Query($"CREATE VIRTUAL TABLE app USING ParsingModule('{log}', '-i:RegEx');" & vbCrLf & "SELECT * FROM app")
        Assert.Equal(2, t.Rows.Count)
        ' Captured by the shipped aliases TIMESTAMP_ISO8601 and INT.
        Assert.Equal({"2024-01-02 10:11:13,001", "7"}, {CStr(t.Rows(1)("datetime_TIME")), CStr(t.Rows(1)("thread_INT"))})
        Assert.Equal("ERROR", t.Rows(1)("level"))
        Assert.Contains("at Job.Run()", CStr(t.Rows(1)("Data")))
    End Sub

    <Fact>
    Public Sub SqliteQueryMatchesWithRegexp()
        Dim t = Query("SELECT 'abc' REGEXP 'b' AS M, 'abc' REGEXP '^b' AS N")
        Assert.Equal({1L, 0L}, {CLng(t.Rows(0)("M")), CLng(t.Rows(0)("N"))})
    End Sub

    Private Shared m_Tried As Boolean

    ''' <summary>Yes to the offer to enter a code, then a well-formed code in the register form once; OK or Cancel to the rest.</summary>
    Private Shared Function Answer(d As Form) As DialogResult
        If Not TypeOf d Is AlreLor.WinForms.frmRegisterProduct Then Return If(JobsSetup.AllControls(d).Any(Function(c) c.Text.Contains("Do you have a license code?")), DialogResult.Yes, DialogResult.OK)
        If m_Tried Then Return DialogResult.Cancel
        m_Tried = True
        CType(JobsSetup.Field(d, "txtOrderId"), Control).Text = "123456"
        CType(JobsSetup.Field(d, "txtLicenseCode"), Control).Text = "ABC-123-456"
        CType(JobsSetup.Field(d, "btnOK"), DevExpress.XtraEditors.SimpleButton).PerformClick()
        Return DialogResult.None
    End Function

    <Fact>
    Public Sub AfterTheTrialYesOpensRegisterFormWhoseChecksRefuseAWellFormedCode()
        JobsSetup.Root()
        Dim ctx As New MyAppContext()
        ' The test's own settings folder, the first run dated 25 days back as the program stores it.
        Dim given = AlreLor.CommonServiceProviders.Configuration
        Dim dataHome = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(JobsSetup.Root(), "ended"))
        Dim cfg As New AlreLor.Services.RunningApplication.ConfigurationManagerService(ctx.ApplicationName)
        For Each key In {"DFR", "DFR_" & ctx.ApplicationVersionMajor, "DFR_" & ctx.ApplicationVersionShort}
            cfg.SetConfig(key, Date.Now.AddDays(-25).ToString("yyyy-MM-dd HH:mm:ss"), True)
        Next
        Dim ended As New ManualResetEventSlim()
        m_Tried = False
        Try
            ' Main runs on the tests' UI thread.
            JobsSetup.EndUi()
            JobsSetup.OnUiThread(Sub()
                                     Try
                                         GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
                                     Finally
                                         ended.Set()
                                     End Try
                                 End Sub)
            Assert.True(JobsSetup.WaitFor(Function() ended.IsSet, pick:=AddressOf Answer), "still running; " & JobsSetup.OpenFormsText())
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
            AlreLor.CommonServiceProviders.Configuration = given
        End Try
        Assert.True(m_Tried, "no register form")
        Assert.Contains(JobsSetup.Dialogs, Function(d) d.Contains("Error. Please enter valid license code"))
        Assert.DoesNotContain(JobsSetup.Dialogs, Function(d) d.Contains("Invalid registration code"))
        Assert.False(GlobalAppProperties.LicenseHelpers.IsRegisteredProduct)
    End Sub
End Class
