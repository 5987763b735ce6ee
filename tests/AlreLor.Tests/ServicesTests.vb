Imports AlreLor.Services
Imports AlreLor.Services.Logging
Imports AlreLor.TextUtils
Imports log4net

Public Class ServicesTests
    Public Sub New()
        EnsureServices()
    End Sub

    <Fact>
    Public Sub Log4NetLoggerWritesToFile()
        Dim logFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
        Dim appender As New Appender.FileAppender() With {.File = logFile, .Layout = New Layout.PatternLayout("%level %message%newline")}
        appender.ActivateOptions()
        Config.BasicConfigurator.Configure(LogManager.GetRepository(GetType(Log4NetLogger).Assembly), appender)
        Dim logger As New MultiLogger()
        logger.AddLogger(New Log4NetLogger())
        logger.Warning("disk almost full")
        logger.Write("query done")
        appender.Close()
        Assert.Contains("WARN disk almost full", File.ReadAllText(logFile))
        Assert.Contains("INFO query done", File.ReadAllText(logFile))
    End Sub

    <Fact>
    Public Sub ExceptionStackCollectsReportedExceptions()
        GlobalExceptionStack.Register()
        Dim inner As New InvalidOperationException("inner")
        Dim unused = New GlobalExcStackReportingException("outer", inner)
        Assert.Same(inner, GlobalExcStackReportingException.GlobalExceptionStackService.Exceptions.Peek())
    End Sub

    <Fact>
    Public Sub MaskSensitiveInformationRemovesPasswordLines()
        Dim masked = TextHelpers.MaskSensitiveInformation("open db" & vbLf & "Server=x; password=secret;" & vbLf & "Data Source=x;Pwd=secret;" & vbLf & "password=secret" & vbLf & "done", "***")
        Assert.Equal("open db" & vbLf & "***" & vbLf & "***" & vbLf & "***" & vbLf & "done", masked)
    End Sub

    <Fact>
    Public Sub ImportOfItselfEndsWithErrorLine()
        Dim sqlFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sql")
        File.WriteAllText(sqlFile, "select 1" & vbCrLf & "-- INCLUDE FILE: " & sqlFile)
        Assert.Contains("-- ERROR: importing external content", TextHelpers.ProcessImportText(File.ReadAllText(sqlFile), "--"))
    End Sub

    <Fact>
    Public Sub MaskSensitiveInformationDropsUrlCredentials()
        Assert.DoesNotContain("pa55", TextHelpers.MaskSensitiveInformation("get https://bob:pa55@example.invalid/x", "***"))
    End Sub

    <Fact>
    Public Sub ValidatorsTellValidFromInvalid()
        Assert.True(StringValidators.IsValidJSON("{""a"": [1, 2]}"))
        Assert.False(StringValidators.IsValidJSON("{""a"": }"))
        Assert.True(StringValidators.IsValidXML("<a><b/></a>"))
        Assert.False(StringValidators.IsValidXML("<a>"))
    End Sub
End Class
