' Dispatches ribbon command names from the main form to dialogs, tool windows, query-set loading,
' help files and web links, and hosts the shared routines that build, save and reopen SQL
' data-source query views. ExecuteCommand clears the global exception stack and then picks one
' branch by the command's text. CreateQueryDatabasesForm runs the DevExpress connection and query
' wizards, can write the encrypted data source XML to a .lpldsqry file, and fills the data into a
' data view form. OpenLplDataSourceQuery follows that saved file back: it reads, decrypts and
' loads the XML, rebinds a stored connection of the same name, fills, and opens the view.
Imports System.IO
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.UI.Sql
Imports AlreLor.Cryptography.Symmetric
Imports AlreLor.Services
Imports AlreLor.Services.RunningApplication
Imports AlreLor.WinForms
Imports AlreLor.WinForms.XtraDataSources

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region " Execute Ribbon Commands "
    ''' <summary>
    ''' cmd is the ribbon command's text key; a key that matches no Case reaches Case Else, which
    ''' shows it only while a debugger is attached and otherwise does nothing.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal cmd As String)

        ' Clearing first keeps exceptions recorded during this command apart from earlier ones;
        ' the null-conditional skips the clear when no exception stack service exists.
        GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()

        Select Case cmd
            Case "Test"
                Task.Delay(3000).Wait()
                Throw New ApplicationException("Test Long Operation")
            Case "Register This Copy"
                Dim f As New frmRegisterProduct With {.Owner = Me}
                HelpersUI.ShowDialog(f)
            Case "HelpAbout"
                Dim f As New frmAbout With {.Owner = Me}
                HelpersUI.ShowDialog(f)
            ' NameOf turns the method name into the key "OpenSamples", so the key follows the
            ' method if it is renamed.
            Case NameOf(OpenSamples)
                OpenSamples()
            Case "Buy Now"
                Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.ShareByEamil))

            Case "AlreLor Web Site"
                ' The second argument is handed to the started process as its command-line
                ' arguments.
                Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.OfficialWebSite), "-New")
            Case "Support Portal"
                Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.OfficialHelp), "-New")
            Case "Facebook Share"
                Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.ShareByFacebook), "-New")
            Case "Post on X"
                Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.ShareByTwitter), "-New")
            Case "Please Like our Facebook page"
                Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.FacebookPage), "-New")
            Case "Linkedin Share"
                Process.Start(GlobalAppProperties.MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.ShareByLinkedIn), "-New")
            Case "Give Feedback"
                Process.Start("http://feedback.example/forums/153788/category/45437", "-New")
            Case "Knowledge Base"
                Process.Start("http://feedback.example/knowledgebase")
            Case "Other Web Resources"
                Process.Start("http://feedback.example/knowledgebase/articles/66878")
            Case "Stackoverflow.com"
                Process.Start("http://stackoverflow.com/questions/tagged/logparser")
            Case "IIS Log Parser Forum"
                Process.Start("http://forums.iis.net/default.aspx?GroupID=51")
            Case "Books from Amazon"
                Process.Start("http://astore.amazon.com/example-20")
            Case "Facebook FQL"
                Process.Start("http://developers.facebook.com/docs/reference/fql/")
            Case "Open User Folder"
                Process.Start(MyAppSettings.OtherOptions.DefaultUserFilesFolder)

            Case "Options"
                Dim f As New frmOptions() With {.Owner = Me}
                Dim r As DialogResult = HelpersUI.ShowDialog(f)
                ' Any result other than None, Cancel included, reapplies the settings, so changes
                ' the dialog made are picked up whichever way it closed.
                If r <> DialogResult.None Then
                    ApplyApplicationSettings()
                End If
            Case "Constants"
                Dim f As New frmConstants With {.Owner = Me}
                HelpersUI.ShowDialog(f)
            Case "Code Snippets"
                GlobalAppProperties.AppForms.OpenForm(GlobalAppProperties.AppForms.frmCodeSnippets, True)
            Case "Exit"
                If GlobalAppProperties.MessageBoxes.ShowConfirm("Are you sure you want to exit this application?", "") Then
                    Application.Exit()
                End If

            Case "Log Parser Help"
                ' The file name is appended with no separator, so GetLogParserInstallDir must
                ' return a path that already ends in one.
                Process.Start(DataFactory.GetLogParserInstallDir() & "LogParser.chm")
            Case "Dashboard Help"
                ' This link will work only when the document is installed locally
                Process.Start(Path.Combine(System.Windows.Forms.Application.StartupPath, "Help\DashboardHelp.chm"))
            Case "User Interface Help"
                ' This link will work only when the document is installed locally
                Process.Start(Path.Combine(System.Windows.Forms.Application.StartupPath, "Help\UserInterfaceHelp.chm"))

            Case "New"
                ' Falls back to query type 1 when no last-used type has been stored in the app
                ' state.
                Dim lastQueryType As Integer = GlobalAppProperties.AppStateService.GetValue(Of Integer)("LastQueryTypeUsed", 1)
                NewQuery(lastQueryType)
            Case "Reload Queries"
                ' Reloads the existing set object from its current storage before the query list
                ' is rebuilt.
                m_QueriesSet.LoadSet()
                LoadQueries(Guid.Empty)
            Case "OpenQueryFile"
                OpenFile()
            Case "OpenQuerySet"
                OpenQuerySet()
            Case "SaveQuerySetAs"
                SaveQuerySetAs()
            Case "LoadFromSQL"
                ' SQL storage is turned on only for registered copies; otherwise an explanation is
                ' shown and the current set and its storage mode stay as they were.
                If GlobalAppProperties.LicenseHelpers.IsRegisteredProduct Then
                    m_QueriesSet.LoadFromSQL = True
                    LoadQueries(Guid.Empty)
                Else
                    GlobalAppProperties.MessageBoxes.ShowInfo(
                        "When using local file storage, if one user saves a query, another user must recreate it to use it. " &
                        "With Log Parser Lizard, you can save queries in a SQL Server database to share them between users. " &
                        "You can set up the database from the Settings dialog box. " &
                        "This feature is available only to company license holders.", "")
                End If
            Case "LoadFromDefaultFile"
                ' A new set object replaces the old one instead of reloading it, and LoadFromSQL
                ' is cleared so the list comes from the default file.
                m_QueriesSet = New DataLayer.QueriesSet(MyAppSettings.DefaultQuerySet)
                m_QueriesSet.LoadFromSQL = False
                LoadQueries(Guid.Empty)

            Case "MRU List"

            Case "All Queries"
                GlobalAppProperties.AppForms.OpenForm(GlobalAppProperties.AppForms.frmAllQueries, True)
            Case "Check for Updates"
                HelpersUI.CheckForUpdates()
            Case "ShowOutputWindow"
                pnlOutputWindow.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible
            Case "ShowQueriesWindow"
                pnlQueries.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible
            Case "Open LPL Data Folder"
                Process.Start(MyAppSettings.OtherOptions.DefaultUserFilesFolder)

            Case "Notes"

                GlobalAppProperties.AppForms.frmNotes.Show()


            Case "WYSIWYG Report Designer"
                Dim form As New frmSnapReportEdit With {.Icon = My.Resources.Expander_1, .WindowState = FormWindowState.Maximized}
                GlobalAppProperties.AppForms.OpenSDIForm(form)
            Case "DashboardViewer"
                Dim form As New frmDashboardView With {.Icon = My.Resources.Expander_1, .WindowState = FormWindowState.Maximized}
                GlobalAppProperties.AppForms.OpenSDIForm(form)

            Case "StepByStepGuide"
                StartTutorial()
            Case "QueryDatabases"
                ' CreateQueryDatabasesForm returns Nothing when either wizard is cancelled, so a
                ' form opens only after both wizards complete.
                Dim f As Form = CreateQueryDatabasesForm(Me)
                If f IsNot Nothing Then
                    GlobalAppProperties.AppForms.OpenForm(f, True)
                End If
            Case "Open Tools Folder"
                Process.Start(Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Log Parser Lizard Tools"))
            Case "RegEx Builder"
                Dim f As New WinForms.RegExBuilder.frmRegexBuilder With {.StartPosition = FormStartPosition.CenterScreen}
                f.btnSave.Visible = False
                f.Show()
            Case "Create OleDB Connection String"
                CreateDbConnectionStringAndCopyToClipboard()
            Case "TextEditor"
                ' OpenTextEditor can return Nothing; the null-conditional calls then do nothing.
                Dim f As Form = Main.OpenTextEditor()
                f?.Show()
                f?.Focus()
            Case "Local Web Server"
                Dim f As New frmWebServer
                f.ShowDialog()


            Case Else
                If Debugger.IsAttached Then
                    MsgBox("UNKNOWN COMMAND " & cmd)
                End If
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Returns a filled but unopened frmDataView and leaves opening it to the caller, or Nothing if
    ''' the user cancels a wizard. It has no Catch, so a failure in Fill reaches the caller after
    ''' the wait form is closed.
    ''' </summary>
    Public Shared Function CreateQueryDatabasesForm(owner As Form) As Form

        WorkingIndicator.Current.StopAnimation()

        Dim dataSource = New SqlDataSource()

        Dim ctx = New DevExpress.DataAccess.UI.Sql.ConfigureConnectionContext() With {
            .ConnectionStorageService = XtraDataSourcesHelpers.DefaultConnectionStorageService,
            .Owner = owner
        }
        ' Or adds these flags to the existing options: the connection name becomes read-only and
        ' the directory of file data sources is saved by default.
        ctx.Options = ctx.Options Or DevExpress.DataAccess.Wizard.SqlWizardOptions.SetConnectionNameAsReadonly Or DevExpress.DataAccess.Wizard.SqlWizardOptions.SaveFileDataSourceDirectoryByDefault

        ' Prompt makes the wizard ask the user whether database credentials are saved with the
        ' connection.
        ctx.DatabaseCredentialsSavingBehavior = DevExpress.DataAccess.Wizard.SensitiveInfoSavingBehavior.Prompt

        Dim result As Boolean = SqlDataSourceUIHelper.ConfigureConnection(dataSource, ctx)

        ' Cancelling here leaves nothing saved or filled.
        If Not result Then Return Nothing

        Dim editContext As EditQueryContext = New EditQueryContext() With {.Owner = owner}
        editContext.Options = editContext.Options Or DevExpress.DataAccess.Wizard.SqlWizardOptions.DecideQueryStorageType

        Dim res = SqlDataSourceUIHelper.AddQuery(dataSource, editContext)
        If Not res Then Return Nothing

        If GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to save the data source query for later use? All connection settings will be encrypted " &
                                                        "and saved into a file named *.lpldsqry that can be opened from the LPL main window.", "") _
            Then

            ' Cancelling the file dialog gives an empty name, so the write is skipped but the form
            ' is still built and filled.
            Dim fname = GlobalProperties.CommonFileDialogs.ShowSaveFile("", "LPL Data Source Query(*.lpldsqry)|*.lpldsqry", Nothing, 0)
            If String.IsNullOrEmpty(fname) = False Then
                ' OpenLplDataSourceQuery reads this file with QuickDecrypt, so it can reopen the
                ' file only if QuickDecrypt reverses QuickEncrypt.
                Dim x = dataSource.SaveToXml().ToString()
                x = QuickEncrypt(x)
                File.WriteAllText(fname, x)
            End If
        End If

        Try

            ' The wait form covers only the fill; Finally closes it whether Fill succeeds or
            ' throws.
            GlobalAppProperties.AppForms?.ShowWaitForm(Nothing, Nothing)

            dataSource.Fill()

            ' The data source started empty, so Queries(0) is the query the wizard just added; the
            ' title is built as connection name, colon, query name.
            Dim f As New frmDataView With {.DataSource = dataSource, .Text = $"{dataSource.ConnectionName}: {dataSource.Queries(0).Name}"}
            Return f
        Finally
            GlobalAppProperties.AppForms?.CloseWaitForm()
        End Try
    End Function

    ''' <summary>
    ''' Unlike CreateQueryDatabasesForm, this opens the view itself and also returns it; any failure
    ''' in reading, decrypting, parsing or filling goes to the app exception handler and the
    ''' function returns Nothing.
    ''' </summary>
    Public Shared Function OpenLplDataSourceQuery(fname As String) As Form
        WorkingIndicator.Current.StopAnimation()

        Try
            GlobalAppProperties.AppForms?.ShowWaitForm(Nothing, Nothing)

            Dim x = File.ReadAllText(fname)
            x = QuickDecrypt(x)

            Dim dataSource As SqlDataSource = New SqlDataSource()
            Dim q = XDocument.Parse(x)
            ' FirstNode is the root element of the decrypted document, the same element SaveToXml
            ' produced when the file was written.
            dataSource.LoadFromXml(q.FirstNode)

            ' When storage holds a connection with the saved name, its parameters replace the ones
            ' loaded from the file; names match ignoring case, and if several match, the last one
            ' assigned stays.
            If XtraDataSourcesHelpers.DefaultConnectionStorageService.Contains(dataSource.ConnectionName) Then
                For Each con In XtraDataSourcesHelpers.DefaultConnectionStorageService.GetConnections() _
                    .Where(Function(c) String.Equals(c.Name, dataSource.ConnectionName, StringComparison.OrdinalIgnoreCase))
                    dataSource.ConnectionParameters = con.CreateDataConnectionParameters()
                Next
            End If

            dataSource.Fill()

            ' Queries(0) requires the loaded XML to contain at least one query; otherwise the
            ' indexer throws and the Catch handles it.
            Dim f As New frmDataView With {.DataSource = dataSource, .Text = $"{dataSource.ConnectionName}: {dataSource.Queries(0).Name}"}

            GlobalAppProperties.AppForms.OpenForm(f, True)
            Return f

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        Finally
            GlobalAppProperties.AppForms?.CloseWaitForm()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs its body through CallOnUIThread so the prompt and file opening happen on the UI thread.
    ''' After the user confirms, it opens four sample query files from My Documents and then shows
    ''' an alert that opens the user files folder when clicked.
    ''' </summary>
    Public Sub OpenSamples()
        Try
            Me.CallOnUIThread(
            Sub()

                If Not GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to open and run some query samples?", "") Then Return
                ' One parameters object with Run set is shared by all four calls, so each sample
                ' runs as soon as it opens.
                Dim r As New RunQueryParameters With {.Run = True}
                ' The null-conditional chain skips each open when no main form is registered, yet
                ' the alert below is still shown.
                GlobalAppProperties.AppForms?.AppMainForm?.OpenFile(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Log Parser Lizard\Samples\Olympic Medals Sample 1.lplquery"), r)
                GlobalAppProperties.AppForms?.AppMainForm?.OpenFile(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Log Parser Lizard\Samples\Olympic Medals Sample 2.lplquery"), r)
                GlobalAppProperties.AppForms?.AppMainForm?.OpenFile(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Log Parser Lizard\Samples\Olympic Medals Sample 3.lplquery"), r)
                GlobalAppProperties.AppForms?.AppMainForm?.OpenFile(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Log Parser Lizard\Samples\Sample Query 4.lplquery"), r)
                ServiceProviders.Instance.GetProvider(Of UI.IAlertNotfications)().ShowAlertInformation("Do not forget to check samples from users located in 'My Documents\Log Parser Lizard\Samples' folder. Send us your own samples and we will include them too :)",
                                                      Sub() Process.Start(MyAppSettings.OtherOptions.DefaultUserFilesFolder))

            End Sub
        )
        Catch ex As Exception
            ' Exceptions raised by the sample opening or the alert go to the app exception handler
            ' instead of reaching ExecuteCommand.
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

End Class
