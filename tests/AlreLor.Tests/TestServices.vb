Imports AlreLor.Services.Logging
Imports AlreLor.Services.RunningApplication

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Registers the common services once for all tests, with the configuration in a fresh temp file.
''' </summary>
Public Module TestServices
    Public ReadOnly ConfigFile As String = Path.Combine(Path.GetTempPath(), "alrelor-tests-" & Guid.NewGuid().ToString("N"), "Test.config")

    Private ReadOnly Init As New Lazy(Of Boolean)(
        Function()
            CommonServiceProviders.AppContext = New GenericAppContextBase("AlreLorTests", 1, 2, 3)
            CommonServiceProviders.Configuration = New ConfigurationManagerService("Test", ConfigFile)
            CommonServiceProviders.Logger = New NullLogger()
            ' Mono's VBCodeProvider runs "vbnc" from PATH; the build writes one beside the tests.
            Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
            Return True
        End Function)

    Public Sub EnsureServices()
        Dim unused = Init.Value
    End Sub
End Module
