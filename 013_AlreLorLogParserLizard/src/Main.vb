' Startup and shutdown code for a Windows Forms log-query application. Main wires assembly
' resolution and the global exception handlers, then calls SetupOnStart, which prepares the user
' folder, log4net logging, the service registry, culture and DevExpress settings. Main then runs
' the uninstall, first-run, trial and password gates in that order, and finally RunMainForm, which
' picks a form from the single command-line argument. Most helpers read shared state through
' GlobalAppProperties and MyAppSettings, so they depend on SetServices having registered the
' providers first. CleanServices runs in Main's Finally block on every exit path, including early
' Exit Sub returns.
Imports Google.Apis.Bigquery.v2.Data
Imports AlreLor.Services
Imports AlreLor.Services.Security
Imports AlreLor.WinForms.RegExBuilder
Imports System.Net
Imports System.Threading
Imports log4net
Imports log4net.Appender
Imports log4net.Layout
Imports log4net.Repository.Hierarchy
Imports AlreLor.Services.RunningApplication
Imports AlreLor.WinForms
Imports AlreLor.WinForms.NotesWindow
Imports AlreLor.WinForms.Services
Imports AlreLor.WinFormsCS
Imports AlreLor.ApplicationBuildingBlocksCS

Module Main

    ''' <summary>Environment.UserInteractive, which Mono always answers False; a Windows Forms program there runs on a display.</summary>
    Friend ReadOnly Property UserInteractive As Boolean = Environment.UserInteractive OrElse Type.GetType("Mono.Runtime") IsNot Nothing

    ''' <summary>
    ''' Runs when Application.Run ends. A failure while logging or saving state is swallowed, and is
    ''' shown in a warning box only when a debugger is attached, so shutdown is never interrupted.
    ''' </summary>
    Private Sub OnApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
        Try
            GlobalAppProperties.Logger.Info("Application exit.", Nothing)
            MyAppSettings.SaveApplicationState()

        Catch ex As Exception
            If Debugger.IsAttached Then MessageBox.Show("OnApplicationExit: " & ex.ToString, "LPL - DEBUG", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Sends exceptions from the UI thread to the shared exception handler; without this handler
    ''' Windows Forms would show its own default dialog.
    ''' </summary>
    Private Sub OnApplicationThreadExceptin(sender As Object, e As ThreadExceptionEventArgs)
        GlobalAppProperties.ExceptionHandler.HandleAppException(e.Exception)
    End Sub

    Private Sub OnCurrentDomainUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        ' ExceptionObject is typed Object, so it is cast before it is forwarded to the same
        ' handler used for UI-thread and task exceptions.
        Dim exception As Exception = CType(e.ExceptionObject, Exception)

        GlobalAppProperties.ExceptionHandler.HandleAppException(exception)

    End Sub

    ''' <summary>
    ''' Handles faulted tasks whose exceptions were never awaited or read, which the runtime raises
    ''' when the task is finalized.
    ''' </summary>
    Private Sub MyUnobservedTaskException(sender As Object, e As System.Threading.Tasks.UnobservedTaskExceptionEventArgs)
        GlobalAppProperties.ExceptionHandler.HandleAppException(e.Exception)
    End Sub

    ''' <summary>
    ''' Assembly resolution works in order: resource requests are declined, then an already loaded
    ''' assembly with the same full name is reused, then ExternalReferences next to the entry
    ''' assembly is tried, then the user's Plugins folder. Returning Nothing lets the runtime report
    ''' its normal load failure.
    ''' </summary>
    Private Function MyAssemblyResolve(ByVal sender As Object, ByVal args As ResolveEventArgs) As Reflection.Assembly
        ' Returning Nothing for satellite resource assemblies lets resource lookup fall back to
        ' the neutral culture instead of probing the folders below.
        If args.Name.Contains(".resources") Then Return Nothing
        Dim assembly As Reflection.Assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) a.FullName = args.Name)
        If assembly IsNot Nothing Then
            Return assembly
        End If

        Dim requestedAssemblyName As String = args.Name.Split(",")(0) & ".dll".ToLower

        ' LoadFrom throws when the file is absent; the empty Catch lets the search go on to the
        ' next folder.
        Try
            Dim executingPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)
            executingPath = IO.Path.Combine(executingPath, "ExternalReferences")
            Dim assemblyPath As String = IO.Path.Combine(executingPath, requestedAssemblyName)
            Return System.Reflection.Assembly.LoadFrom(assemblyPath)
        Catch ex As Exception
        End Try

        Try
            ' Runs only if the first folder failed. It reads GlobalAppProperties.AppContext, which
            ' may not be set when resolution happens before SetServices, and any such error is
            ' also swallowed.
            Dim assemblyPath As String = IO.Path.Combine(GlobalAppProperties.AppContext.UserDocsFolder, "Plugins", requestedAssemblyName)
            Return System.Reflection.Assembly.LoadFrom(assemblyPath)
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' The main entry point for the LPL application.
    ''' </summary>
    <STAThread()>
    Sub Main(ByVal args As String())
        Try

            ' The resolver is attached before SetupOnStart so that assemblies first needed during
            ' setup can already be found in the extra folders.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyAssemblyResolve
            SetupOnStart()

            AddHandler System.Windows.Forms.Application.ApplicationExit, AddressOf OnApplicationExit
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf OnApplicationThreadExceptin
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnCurrentDomainUnhandledException
            AddHandler TaskScheduler.UnobservedTaskException, AddressOf MyUnobservedTaskException

            Dim commandLine As RunningApplication.CommandLineArguments = New RunningApplication.CommandLineArguments(args)
            ' The parsed arguments are stored before the checks below so that later services can
            ' read them from the app context.
            GlobalAppProperties.AppContext.CommandLine = commandLine

            ' When the uninstall argument is present, startup stops here after the uninstall work;
            ' the Finally block still saves state.
            If UninstallCheck() Then Exit Sub

            If GlobalAppProperties.AppContext.Extensions.DateFirstRun.IsFirstRunLatestVersion Then
                Dim frmAbout = New frmAbout
                ' When the process is not interactive, every dialog here is skipped.
                If UserInteractive Then frmAbout.ShowDialog()
            End If

            ' The trial gate applies only to unregistered copies. After the trial expires, the
            ' user either registers or sees the about box, and startup ends unless registration
            ' succeeded.
            If Not GlobalAppProperties.LicenseHelpers.IsRegisteredProduct Then

                ' Days are counted from the first run of the latest major version. For example,
                ' with a 30-day trial and a first run on March 1, any start after the moment of
                ' March 31 has the trial expired.
                If Date.Now > GlobalAppProperties.AppContext.Extensions.DateFirstRun.DateFirstRunLastMajorVersion.AddDays(GlobalAppProperties.AppContext.Extensions.TrialPeriod) Then

                    If GlobalAppProperties.MessageBoxes.ShowConfirm($"AlreLor Software offers {GlobalAppProperties.AppContext.Extensions.TrialPeriod} days of evaluation for users to test and evaluate {GlobalAppProperties.AppContext.ApplicationName}. To continue using it, you must purchase a license from {GlobalAppProperties.AppContext.Extensions.Marketing.GetUrl(IMarketingHelperService.MarketingHelperType.BuyLogParserLizard)}. Do you have a license code?", "") Then
                        Dim frmRegisterProduct = New WinForms.frmRegisterProduct
                        frmRegisterProduct.Owner = GlobalAppProperties.AppForms?.AppMainForm
                        If UserInteractive Then frmRegisterProduct.ShowDialog()
                    Else
                        Dim frmAbout = New frmAbout
                        If UserInteractive Then frmAbout.ShowDialog()
                    End If

                    ' Checked again after the dialogs, because registering in frmRegisterProduct
                    ' is the only way to pass this gate.
                    If Not GlobalAppProperties.LicenseHelpers.IsRegisteredProduct Then Exit Sub

                End If
            End If

            ' The password prompt uses masked input; a cancelled dialog and a wrong password both
            ' end startup without opening any form.
            If MyAppSettings.IsProgramgPasswordProtected Then
                Dim frm As New WinForms.InputBoxDialog("Please enter the password to run Log Parser Lizard.", "Password required")
                frm.txtInput.Properties.UseSystemPasswordChar = True
                frm.StartPosition = FormStartPosition.CenterScreen

                If HelpersUI.ShowDialog(frm) <> DialogResult.OK Then
                    Exit Sub
                End If
                Dim pwd As String = frm.txtInput.Text
                If Not MyAppSettings.CheckStartupPassword(pwd) Then
                    GlobalAppProperties.MessageBoxes.ShowError("Invalid password. You cannot run " & GlobalAppProperties.AppContext.ApplicationNameAndVersion, "")
                    Exit Sub
                End If
            End If

            RunMainForm()

        Catch ex As Exception
            ' Any exception escaping startup or the form's run is logged as fatal. The full stack
            ' is shown only under a debugger, otherwise just the message.
            GlobalAppProperties.Logger.Fatal("Unexpected error in Main().", ex)
            MsgBox("Unexpected error in Main(): " & If(System.Diagnostics.Debugger.IsAttached, ex.ToString, ex.Message))

        Finally
            CleanServices()
        End Try

    End Sub

    ''' <summary>
    ''' A seasonal skin is applied only when holiday skins are enabled and today falls in one of the
    ''' listed windows. Otherwise the configured skin and palette are used. The DevExpress skin
    ''' registration must come before a skin name is set.
    ''' </summary>
    Sub SetApplicationStyle()
        Try
            DevExpress.UserSkins.BonusSkins.Register()
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.Skins.SkinManager.EnableMdiFormSkins()

            If MyAppSettings.HolidaySkins Then
                Dim dtNow As DateTime = DateTime.Now


                Dim dtStart As New DateTime(dtNow.Year, 12, 23)
                Dim dtEnd As New DateTime(dtNow.Year, 12, 31)
                ' Both bounds are midnight and both comparisons are strict, so the window covers
                ' Dec 23 from just after 00:00 through the end of Dec 30. Dec 31 falls outside it.
                If dtNow > dtStart AndAlso dtNow < dtEnd Then
                    DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Xmas 2008 Blue"
                    Exit Sub
                End If

                ' Same strict rule: Jan 1 just after midnight through Jan 2. Each match exits
                ' early, so the fallback style below is skipped.
                dtStart = New DateTime(dtNow.Year, 1, 1)
                dtEnd = New DateTime(dtNow.Year, 1, 3)
                If dtNow > dtStart AndAlso dtNow < dtEnd Then
                    DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Xmas 2008 Blue"
                    Exit Sub
                End If

                ' Covers Oct 28 through Oct 31. The windows below likewise cover Feb 13 to 14, Jun
                ' 21 to 25 and Mar 20 to 24.
                dtStart = New DateTime(dtNow.Year, 10, 28)
                dtEnd = New DateTime(dtNow.Year, 11, 1)
                If dtNow > dtStart AndAlso dtNow < dtEnd Then
                    DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Pumpkin"
                    Exit Sub
                End If

                dtStart = New DateTime(dtNow.Year, 2, 13)
                dtEnd = New DateTime(dtNow.Year, 2, 15)
                If dtNow > dtStart AndAlso dtNow < dtEnd Then
                    DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Valentine"
                    Exit Sub
                End If

                dtStart = New DateTime(dtNow.Year, 6, 21)
                dtEnd = New DateTime(dtNow.Year, 6, 26)
                If dtNow > dtStart AndAlso dtNow < dtEnd Then
                    DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Summer 2008"
                    Exit Sub
                End If

                dtStart = New DateTime(dtNow.Year, 3, 20)
                dtEnd = New DateTime(dtNow.Year, 3, 25)
                If dtNow > dtStart AndAlso dtNow < dtEnd Then
                    DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Springtime"
                    Exit Sub
                End If

            End If
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(
                MyAppSettings.ApplicationStyle,
                MyAppSettings.ApplicationStylePalette
                )
        Catch ex As Exception
            ' Style errors are logged and shown but not rethrown, so the application continues
            ' with whatever skin was already active.
            CommonServiceProviders.Logger.Error("Error in SetApplicationStyle. " & ex.Message, Nothing)
            MsgBox("Error in SetApplicationStyle. " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Preparation runs in a fixed order: user folder, log folder, log4net, services, culture,
    ''' editor and DevExpress settings, and the stream handlers. Logging must exist before
    ''' SetServices and the later steps log through it.
    ''' </summary>
    Private Sub SetupOnStart()
        'required to make sure HTTPS works on older TLS 
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or
                                               SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12

        Try
            Dim userFilesFolder As String = MyAppSettings.OtherOptions.DefaultUserFilesFolder
            ' When the per-user folder is missing, the user can have the bundled data folder
            ' copied from the install directory; declining leaves the folder absent.
            If Not IO.Directory.Exists(userFilesFolder) Then
                If MessageBox.Show($"It appears that the LPL installation folder is missing for your user account (expected at '{userFilesFolder}'). This can be a settings misconfiguration, but it is also common if LPL was installed under a different user account than the one you are using now. To get started, you can manually copy files from the LPL installation folder ('User's Personal Data Folder') into your documents folder '{userFilesFolder}', or LPL can copy them automatically now. Do you want to copy the required LPL files to your user profile now (recommended)?", "Log Parser Lizard installation configuration", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    Dim sourceFolder As String = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "User's Personal Data Folder\Log Parser Lizard\")
                    ' If the user cancels the copy dialog, ThrowException makes CopyDirectory
                    ' throw, and the Catch below reports the cancel as an error message.
                    My.Computer.FileSystem.CopyDirectory(sourceFolder, userFilesFolder, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error creating the LPL folder: " & ex.Message)
        End Try


        Try
            ' The log directory must exist before the rolling appender opens its file. Creation
            ' errors are ignored in normal runs and rethrown only under a debugger.
            If Not IO.Directory.Exists(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "AppData\Logs")) Then
                Helpers.CreateFolderRecursive(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "AppData\Logs"))
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Throw
        End Try


        Dim h As Hierarchy = CType(LogManager.GetRepository(), Hierarchy)

        Dim patternLayout As New PatternLayout()
        ' Each line holds the date, milliseconds since start padded to 4, the thread, the level
        ' padded to 5, the logger name, the nested context, then the message and a newline.
        patternLayout.ConversionPattern = "%d %-4r [%t] %-5p %c %x - %m%n"
        patternLayout.ActivateOptions()

        Dim roller As New RollingFileAppender()
        roller.AppendToFile = True
        roller.File = IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "AppData\Logs\Log Parser Lizard.log")
        roller.Layout = patternLayout
        ' With size rolling, StaticLogFileName keeps writing to the same file name. When it passes
        ' 10MB it is renamed to a numbered backup, and at most 5 backups are kept.
        roller.MaxSizeRollBackups = 5
        roller.MaximumFileSize = "10MB"
        roller.RollingStyle = RollingFileAppender.RollingMode.Size
        roller.StaticLogFileName = True
        roller.ActivateOptions()
        h.Root.AddAppender(roller)

        ' Level All on the root sends every message, debug included, to the file. Setting
        ' Configured marks the repository as ready without loading an XML config.
        h.Root.Level = log4net.Core.Level.All
        h.Configured = True

        SetServices()

        Try
            ' An empty setting keeps the system culture. An unknown culture name throws, and the
            ' error goes to the debug exception handler instead of stopping startup.
            If MyAppSettings.OtherOptions.DefaultUICulture <> "" Then
                System.Globalization.CultureInfo.DefaultThreadCurrentCulture = New System.Globalization.CultureInfo(MyAppSettings.OtherOptions.DefaultUICulture)
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
        End Try

        AlreLor.LplTextEditor.SyntaxEditor.ucLplTextEditor.EnableCodeCompletion = MyAppSettings.EnableCodeCompletionInTextEditor

        ' Under a debugger the grok patterns are read from a fixed development path; otherwise
        ' they come from the user documents folder.
        If Debugger.IsAttached Then
            AlreLor.TextUtils.GrokAliasesCollection.DefaultGrokPatternsDirectory = "C:\Visual Studio Projects\LLAppBB\Assets\GROK Patterns\"
        Else
            AlreLor.TextUtils.GrokAliasesCollection.DefaultGrokPatternsDirectory = IO.Path.Combine(GlobalAppProperties.AppContext.UserDocsFolder, "RegularExpressionData")
        End If


        ' These global DevExpress settings are set before any main form is created, so every
        ' control built afterwards picks them up.
        DevExpress.XtraEditors.WindowsFormsSettings.SetDPIAware()
        DevExpress.XtraEditors.WindowsFormsSettings.AllowAutoScale = DevExpress.Utils.DefaultBoolean.True
        DevExpress.XtraEditors.WindowsFormsSettings.ForceDirectXPaint()
        DevExpress.XtraEditors.WindowsFormsSettings.AllowDpiScale = True
        DevExpress.XtraEditors.WindowsFormsSettings.ColumnFilterPopupMode = DevExpress.XtraEditors.ColumnFilterPopupMode.Excel
        DevExpress.XtraEditors.WindowsFormsSettings.AllowDefaultSvgImages = DevExpress.Utils.DefaultBoolean.True
        DevExpress.XtraEditors.WindowsFormsSettings.TouchUIMode = DevExpress.LookAndFeel.TouchUIMode.False
        DevExpress.XtraEditors.WindowsFormsSettings.ScrollUIMode = DevExpress.XtraEditors.ScrollUIMode.Desktop
        DevExpress.XtraEditors.WindowsFormsSettings.PopupMenuStyle = DevExpress.XtraEditors.Controls.PopupMenuStyle.Default
        DevExpress.XtraEditors.WindowsFormsSettings.UseAdvancedFilterEditorControl = DevExpress.Utils.DefaultBoolean.True
        DevExpress.XtraEditors.WindowsFormsSettings.DefaultAllowHtmlDraw = True

        AlreLor.WinForms.CalculatedFieldEditor.CustomFunctions.Helpers.RegisterAllOperators()

        ' Registers an opener under the "s3" key, so the stream factory can map a Uri to the S3
        ' reader by that key.
        InputOutput.StreamFactory.StreamBuilders("s3") = New Func(Of Uri, IO.Stream)(AddressOf S3Stream.OpenS3Stream)

        ' Visual styles and the text rendering default apply to windows created after this point.
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
    End Sub

    ''' <summary>
    ''' The app context is created and registered before anything that reads
    ''' CommonServiceProviders.AppContext. The marketing, license and dialog providers are set on
    ''' the same registry right after the common Windows Forms services.
    ''' </summary>
    Private Sub SetServices()
        Dim ctx As New MyAppContext()
        ServiceHelpers.RegisterCommonWinFormsServices(ctx)
        CommonServiceProviders.AppContext = ctx

        ServiceProviders.Instance.SetProvider(Of AlreLor.Services.RunningApplication.IMarketingHelperService)(New MarketingHelperService())
        ServiceProviders.Instance.SetProvider(Of AlreLor.Services.RunningApplication.ILicenseHelpersService)(New LplLicenseHelpersService())
        ServiceProviders.Instance.SetProvider(Of Services.UI.ICommonDialogsService)(New MyWinCommonDialogsService())

        AlreLor.Services.GlobalExceptionStack.Register()

        ' The choice of skinned or system file dialogs is read once here from the preference
        ' flags. A change to the setting applies only after a restart.
        WinCommonDialogsService.UseSkinnableCommonDialogs = MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.UseSkinnedWindowsFileDialogs)

    End Sub

    ''' <summary>
    ''' Called from Main's Finally block, so it also runs after early exits. State is saved first,
    ''' then the logger is released.
    ''' </summary>
    Private Sub CleanServices()
        Try
            GlobalAppProperties.AppStateService.SaveApplicationState()

            ' TryCast yields Nothing when the logger does not implement IDisposable, and the
            ' null-conditional call then does nothing.
            Dim disposableImplementation As Object = TryCast(CommonServiceProviders.Logger, IDisposable)
            disposableImplementation?.Dispose()


        Catch ex As Exception
            ' The logger may already be disposed here, so failures are written to Trace instead.
            Trace.WriteLine("CleanServices exception handler (developer responsibility): " & ex.ToString)
        End Try

    End Sub

    Private Sub RunMainForm()

        ' GetCommandLineArgs puts the executable path at index 0, so a length of 2 means exactly
        ' one user argument. It is matched after trimming and lowercasing, so " QuickQuery "
        ' selects the quick query form.
        Dim args() As String = Environment.GetCommandLineArgs()
        Dim formToRun As Form = Nothing
        If args.Length = 2 Then
            Select Case args(1).Trim.ToLower
                Case "quickquery"
                    Dim frmQuickQuery = New frmLogReportCommand()
                    Dim query As New DataLayer.LplQuries(Nothing)
                    ' A new unsaved query record is set up in memory. Its type is the last type
                    ' used, read from app state, with 1 when nothing is stored.
                    query.AddNew()
                    query.fld_QueryName = "New Query"
                    query.fld_QueryType = GlobalAppProperties.AppStateService.GetValue(Of Integer)("LastQueryTypeUsed", 1)
                    Dim inputType As DataFactory.InputTypes = query.fld_QueryType
                    Dim commentChar As String
                    ' Users who are not power users get a sample comment and sample query for the
                    ' chosen type; power users get a bare SELECT stub.
                    If MyAppSettings.IsNotPowerUser Then
                        Select Case inputType
                            Case DataFactory.InputTypes.VbDotNetDataSource
                                commentChar = "'"
                            Case DataFactory.InputTypes.CsDotNetDataSource
                                commentChar = "//"
                            Case DataFactory.InputTypes.PowerShellScript
                                commentChar = "#"
                            Case DataFactory.InputTypes.MySQL
                                commentChar = "-- "
                            Case Else
                                commentChar = "--"
                        End Select
                        query.fld_Query = DataFactory.GetSampleComment(query.fld_QueryType) & vbCrLf & DataFactory.GetSampleQuery(query.fld_QueryType)
                    Else
                        query.fld_Query = "SELECT * FROM "
                    End If
                    ' The grid, chart and dashboard flags are set so that all three result views
                    ' are on for the new query.
                    query.SetFlag(DataLayer.LplQuries.QueryFlags.DisplayGrid)
                    query.SetFlag(DataLayer.LplQuries.QueryFlags.DisplayChart)
                    query.SetFlag(DataLayer.LplQuries.QueryFlags.DisplayDashboard)
                    frmQuickQuery.Query = query
                    frmQuickQuery.Icon = My.Resources.Expander_1
                    frmQuickQuery.WindowState = FormWindowState.Maximized
                    formToRun = frmQuickQuery
                Case "createconnectionstring"
                    Dim connectionString As String = CommonUiDialogs.ShowConnectionStringDialogMsSqlAndOleDb("")
                    ' Nothing means the dialog was cancelled. On success the string is copied to
                    ' the clipboard and the method returns without opening any form.
                    If connectionString IsNot Nothing Then
                        WinHelpers.ClipboardThreadSafe.SetText(connectionString)
                        GlobalAppProperties.MessageBoxes.ShowInfo("The following connection string has been copied to the Clipboard: " & vbCrLf & connectionString, "")
                    End If
                    Exit Sub
                Case "texteditor"
                    formToRun = OpenTextEditor()
                Case "wysiwygreportdesigner"
                    Dim frmSnapReportDesign = New frmSnapReportEdit()
                    frmSnapReportDesign.Icon = My.Resources.Expander_1
                    frmSnapReportDesign.WindowState = FormWindowState.Maximized
                    formToRun = frmSnapReportDesign
                Case "dashboardviewer"
                    Dim frmDashboardView = New frmDashboardView()
                    frmDashboardView.Icon = My.Resources.Expander_1
                    frmDashboardView.WindowState = FormWindowState.Maximized
                    formToRun = frmDashboardView
                Case "regexbuilder"
                    Dim frmRegexBuilder = New frmRegexBuilder
                    frmRegexBuilder.Icon = My.Resources.Expander_1
                    frmRegexBuilder.btnSave.Visible = False
                    formToRun = frmRegexBuilder
                Case "querydatabse"
                    ' The factory can return Nothing; formToRun then stays Nothing, and the check
                    ' below ends the method.
                    Dim frmQueryDb As Form = AlreLor.LogParserLizard.frmMain.CreateQueryDatabasesForm(Nothing)
                    If frmQueryDb IsNot Nothing Then frmQueryDb.Icon = My.Resources.Expander_1
                    If frmQueryDb IsNot Nothing Then frmQueryDb.WindowState = FormWindowState.Maximized
                    If frmQueryDb IsNot Nothing Then formToRun = frmQueryDb
                Case "notes"
                    Dim frmNotes As New frmNotesWindow()
                    frmNotes.WindowState = FormWindowState.Maximized
                    frmNotes.Icon = My.Resources.Expander_1
                    formToRun = frmNotes
                ' An unknown single argument falls back to the full main window, as running with
                ' no arguments or several arguments does.
                Case Else
                    formToRun = New frmMain()
            End Select

        Else
            formToRun = New frmMain()
        End If

        ' Only the branches that produce no window reach this exit; no alert or form services are
        ' registered then.
        If formToRun Is Nothing Then
            Exit Sub
        End If

        ' The alert and form services are bound to the chosen form, so notifications and
        ' AppMainForm lookups refer to whichever window actually runs.
        ServiceProviders.Instance.SetProvider(Of Services.UI.IAlertNotfications)(New XtraAlertNotificationsService(formToRun))
        Dim appFormService As WinForms.Services.IApplicationFormsService = New MyAppFormsService(formToRun)
        ServiceProviders.Instance.SetProvider(appFormService)

        ' Only frmMain gets its own message loop via Application.Run, which also raises
        ' ApplicationExit when it closes. The standalone tool forms run as modal dialogs.
        If TypeOf formToRun Is frmMain Then
            Application.Run(formToRun)
        Else
            formToRun.ShowDialog()
        End If


    End Sub

    Function OpenTextEditor() As Form
        ' The filter holds description and pattern pairs separated by bars. Index 0 in the call
        ' below selects the first pair, text files.
        Dim filter As String = "Text File (*.txt)|*.txt|Log file (*.log)|*.log|XML File (*.xml)|*.xml|JSON file (*.json)|*.json|Assembler source file (*.asm)|*.asm|Batch file (*.bat)|*.bat|C header file (*.h)|*.h|C source file (*.c)|*.c|C++ header file (*.hpp)|*.hpp|C++ source file (*.cpp)|*.cpp|CSS file (*.css)|*.css|CSharp source file (*.cs)|*.cs|Comma Separated File (*.csv)|*.csv|HTML file (*.htm)|*.htm|HTML file (*.html)|*.html|INI configuration file (*.ini)|*.ini|Java Script file (*.js)|*.js|Java source file (*.java)|*.java|Log Parser SQL File (*.sql)|*.sql|Lua source file (*.lua)|*.lua|PHP source file (*.php)|*.php|Pascal source file (*.pas)|*.pas|Perl source file (*.pl)|*.pl|PowerShell file (*.ps1)|*.ps1|Python 3 source file (*.py3)|*.py3|Python source file (*.py)|*.py|Rich Text RTF file (*.rtf)|*.rtf|Ruby source file (*.rb)|*.rb|Tab Separated File (*.tsv)|*.tsv|Visual Basic (.NET) source file (*.vb)|*.vb|XAML source file (*.xaml)|*.xaml|All files (*.*)|*.*"

        ' The file name comes from the registered dialog service, so SetServices must already have
        ' run.
        Dim fileName As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowOpenFile(filter, 0, Nothing)
        Dim frm As New AlreLor.LplTextEditor.frmMultilineHighlightTextBox()
        frm.OpenFile(fileName, 1, 100000)
        frm.WindowState = FormWindowState.Normal
        Return frm
    End Function

    Private Function InstallCheck() As Boolean
        Try
            Dim res As Boolean = False
            Dim args() As String = Environment.GetCommandLineArgs()
            For Each arg In args
                If arg.Trim.ToLower = "installapp" Then
                    res = True
                    Exit For
                End If
            Next

            If Not res Then Return False

        Catch ex As Exception
            GlobalAppProperties.Logger.Debug("Error while updating installation details. The installer will continue with the installation (you should still be able to use the application normally).", ex)
        Finally
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns False only when no "uninstallapp" argument is found. Once the argument is present,
    ''' the backup, the web notice and the counter update each run in their own Try block, so one
    ''' failing step does not stop the next, and the method returns True.
    ''' </summary>
    Private Function UninstallCheck() As Boolean
        Try
            Dim res As Boolean = False
            Dim args() As String = Environment.GetCommandLineArgs()
            For Each arg In args
                If arg.Trim.ToLower = "uninstallapp" Then
                    res = True
                    Exit For
                End If
            Next

            If Not res Then Return False

            Try
                ' A main form is created only to reach its backup routine through the form
                ' service. It is never shown, and the False argument is passed to
                ' BackupImportantData.
                Dim appFormService As WinForms.Services.IApplicationFormsService = New MyAppFormsService(New frmMain())
                ServiceProviders.Instance.SetProvider(appFormService)
                GlobalAppProperties.AppForms?.AppMainForm?.BackupImportantData(False)
            Catch ex As Exception
                GlobalAppProperties.Logger.Debug("Error creating backup during uninstall. The installer will continue removing the application from the system.", ex)
            End Try

            Try
                ' Only registered copies contact the registration web service. The response string
                ' is kept in a variable but is not used afterwards.
                If GlobalAppProperties.LicenseHelpers.IsRegisteredProduct Then
                    Dim svc As Object = LicenseHelpersService.GetRegistrationWebService()
                    Dim strResp As String = svc.Uninstall(GlobalAppProperties.AppContext.ApplicationCodeName, GlobalAppProperties.AppContext.ApplicationVersion, GlobalAppProperties.LicenseHelpers.OrderID, GlobalAppProperties.LicenseHelpers.RegistrationCode)
                End If

            Catch ex As Exception
                GlobalAppProperties.Logger.Debug("Error while uploading uninstall details. The installer will continue removing the application from the system.", ex)
            End Try

            ' Set after the backup and web steps, whether or not they succeeded, because their
            ' errors were already caught above.
            RunningApplication.InstallationCounters.Uninstalled = True

        Catch ex As Exception
            ' Errors outside the inner blocks appear only under a debugger. The method still
            ' returns True, so Main ends startup either way.
            If Debugger.IsAttached Then
                GlobalAppProperties.MessageBoxes.ShowWarning("Error while removing the application. The installer will continue removing the application from the system. ERROR: " & ex.Message, "")
            End If
        Finally

        End Try

        Return True
    End Function

End Module
