' Builds and drives the main ribbon window through its form events. Load sets up settings,
' services, the gallery of data source types, the saved queries and the command line. OnShown then
' starts the web server, writes a startup line to the output window and checks activation and
' first-run state. The ribbon, gallery, navigation and drag-and-drop handlers turn user actions
' into commands, new queries or opened files. Closing offers to save notes, writes the output log,
' may show a closing form, runs a due backup and releases form services. Every handler sends
' exceptions to the shared exception handler instead of letting them escape.
#If VBC_VER >= 14.0000 Then
Imports System.Windows.Forms
#End If
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.Ribbon.Gallery
Imports DevExpress.XtraBars.Helpers
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.LogParserLizard.LocalWebServer
Imports AlreLor.LogParserLizard.NamedPipesService
Imports AlreLor.Services.UI
Imports AlreLor.Utilities
Imports AlreLor.WinForms
Imports log4net
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports AlreLor.IncrementalUpdate
Imports System.ServiceModel
Imports AlreLor.ApplicationBuildingBlocks
Imports AlreLor.ApplicationBuildingBlocksCS


Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Fields"

#End Region
#Region "Properties"
    ''' <summary>
    ''' Exposes the output window that startup messages and the log file on close read from and
    ''' write to.
    ''' </summary>
    Public ReadOnly Property Output() As ucOutputWindow
        Get
            Return m_Output
        End Get
    End Property

    ''' <summary>
    ''' Creates the query set on first read when Load has not made one yet. It uses the default
    ''' query set from settings and switches to the SQL repository when that is the configured
    ''' default.
    ''' </summary>
    Public ReadOnly Property QueriesSet() As QueriesSet
        Get
            If m_QueriesSet Is Nothing Then
                m_QueriesSet = New QueriesSet(MyAppSettings.DefaultQuerySet)
                If MyAppSettings.UseSqlRepositoryByDefault Then
                    m_QueriesSet.LoadFromSQL = True
                End If
            End If
            Return m_QueriesSet
        End Get
    End Property

    ''' <summary>
    ''' Reading returns the property grid's current object. Writing goes through CallOnUIThread, so
    ''' it can be called from a worker thread without touching the grid off the UI thread.
    ''' </summary>
    Public Property PropertiesObject As Object
        Get
            Return grdProperties.SelectedObject
        End Get
        Set(value As Object)
            ExtensionsUI.CallOnUIThread(Me, Sub()
                                                grdProperties.SelectedObject = value
                                            End Sub)

        End Set
    End Property

    ''' <summary>
    ''' Builds one shared 32x32 image collection on first use and returns the same instance
    ''' afterwards. The images come from the resource stream stored for frmMain.
    ''' </summary>
    Public Shared ReadOnly Property ImgListQueryTypes As ImageCollection
        Get
            If m_imgListQueryTypes Is Nothing Then
                m_imgListQueryTypes = New ImageCollection
                m_imgListQueryTypes.ImageSize = New Size(32, 32)
                m_imgListQueryTypes.ImageStream = CType(New ComponentResourceManager(GetType(frmMain)).GetObject("imgColDataSources.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
                m_imgListQueryTypes.IsDpiAware = DevExpress.Utils.DefaultBoolean.True
                ' Key names are set by position, 0 through 21, so each index must match the order
                ' of images in the resource stream.
                m_imgListQueryTypes.Images.SetKeyName(0, "viewonweb_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(1, "operatingsystem_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(2, "converttoparagraphs_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(3, "servermode_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(4, "database_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(5, "datasource_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(6, "Google32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(7, "facebook.png")
                m_imgListQueryTypes.Images.SetKeyName(8, "usergroup_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(9, "iconfinder_Drive_43378.png")
                m_imgListQueryTypes.Images.SetKeyName(10, "registry32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(11, "calendar_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(12, "exporttoxlsx_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(13, "exporttohtml_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(14, "vb_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(15, "groupfieldcollection_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(16, "csharp_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(17, "powershell.png")
                m_imgListQueryTypes.Images.SetKeyName(18, "feature_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(19, "grid_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(20, "exporttotxt_32x32.png")
                m_imgListQueryTypes.Images.SetKeyName(21, "number_32x32.png")
            End If
            Return m_imgListQueryTypes
        End Get
    End Property
#End Region

    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The style is applied first so the controls created and shown below already use it.
        SetApplicationStyle()



        ' A splash screen opens only for an interactive session, when the preference does not turn
        ' it off, no command-line arguments were given and fast start is off.
        If Environment.UserInteractive = True Then
            If MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.DontShowSplashScreenOnStart) = False Then
                If GlobalAppProperties.AppContext.CommandLine.Arguments.Count = 0 AndAlso MyAppSettings.FastStart = False Then
                    Dim m_splash = New SplashScreenManager(GlobalAppProperties.AppForms.frmAllQueries(), GetType(frmSplashScreen), True, True)
                End If
            End If
        End If

        RibbonControl1.ApplicationCaption = GlobalAppProperties.AppContext.ApplicationName

        m_Output.AllowCopyInTrial = True
        m_Output.EnableSyntaxHyghlighter = True

        RibbonControl1.RibbonStyle = RibbonControlStyle.Office2019
        SetServices()

        StatusBar.Visible = False
        pnlProperties.Visibility = DockVisibility.Hidden
        pnlPreview.Visibility = DockVisibility.Hidden

        AllowDrop = True

        ' The wait form stays off while loading; the last line of this method turns it back on for
        ' interactive sessions only.
        m_EnableWaitForm = False
        Try
            SetTabletMode()
            CheckProdutRegistrationOnLoad()

            ' The query set is rebuilt here even if the QueriesSet property already made one, so
            ' loading always starts from the current settings.
            m_QueriesSet = New QueriesSet(MyAppSettings.DefaultQuerySet)
            If MyAppSettings.UseSqlRepositoryByDefault Then
                m_QueriesSet.LoadFromSQL = True
            End If

            ' The default font sizes are taken before ApplyApplicationSettings runs, so the values
            ' kept are the ones in place before settings change them.
            m_DefaultFontSize = DevExpress.XtraEditors.WindowsFormsSettings.DefaultFont.Size
            m_DefaultMenuFontSize = DevExpress.XtraEditors.WindowsFormsSettings.DefaultMenuFont.Size


            ApplyApplicationSettings()

            ' With a debugger attached, the test button and the output window always show.
            ' Otherwise the test button is hidden and the output window follows the start
            ' preference.
            If Debugger.IsAttached Then
                btnTest.Visibility = BarItemVisibility.Always
                pnlOutputWindow.Visibility = DockVisibility.Visible
            Else
                btnTest.Visibility = BarItemVisibility.Never
                If MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.OpenOutputWindowOnStart) = True Then
                    pnlOutputWindow.Visibility = DockVisibility.Visible
                Else
                    pnlOutputWindow.Visibility = DockVisibility.Hidden
                End If
            End If

            ' The gallery has to be filled before the last used query type can be looked up in it
            ' below.
            LoadInputFormatTypes()

            AddHandler galDataSourceType.GalleryItemClick, AddressOf galDataSourceType_GalleryItemClick1
            ' Restores the last query type used, with 1 when none is stored. If no gallery item
            ' has that value, for example because that format is now hidden, the first visible
            ' item is used and its value replaces the stored one. That keeps the New button's
            ' glyph and hint matching the checked item.
            Dim lastQueryTypeUsed As Integer = GlobalAppProperties.AppStateService.GetValue(Of Integer)("LastQueryTypeUsed", 1)
            Dim defaultGalleryItem As GalleryItem = galDataSourceType.Gallery.GetItemByValue(lastQueryTypeUsed.ToString())
            If defaultGalleryItem Is Nothing Then
                defaultGalleryItem = galDataSourceType.Gallery.GetVisibleItems.Item(0)
                lastQueryTypeUsed = CInt(defaultGalleryItem.Value)
            End If
            galDataSourceType.Gallery.SetItemCheck(defaultGalleryItem, True, True)
            btnNew.Glyph = defaultGalleryItem.Image
            btnNew.Hint = EnumDescriptionAttribute.GetEnumDescription(CType(lastQueryTypeUsed, DataFactory.InputTypes))
            btnNew.LargeGlyph = btnNew.Glyph

            SkinHelper.InitSkinGallery(galMenuSkins, True, True)
            SkinHelper.InitSkinPaletteGallery(galPalleteSkins, True, True)

            ' Guid.Empty is passed as the query id to LoadQueries.
            LoadQueries(Guid.Empty)

            ' After a command line has been processed, the all-queries form and the update prompt
            ' are both skipped.
            Dim commandLineProcessed = ProcessCommandLine()

            If commandLineProcessed = False Then

                If MyAppSettings.FastStart = False Then
                    GlobalAppProperties.AppForms.OpenForm(GlobalAppProperties.AppForms.frmAllQueries, False)
                End If

                If GlobalAppProperties.AppContext.Extensions.DateFirstRun.IsFirstRunLatestVersion = False Then
                    ' Compares only day-of-year numbers. Checked on day 10 and today day 60 gives
                    ' 50, which is over 45, so the user is asked. Day 360 against day 20 gives
                    ' 340, which also prompts. The new day is stored before asking, so a No answer
                    ' still postpones the next prompt.
                    If Math.Abs(MyAppSettings.AutoUpdateCheckedDayOfYear - DateTime.Today.DayOfYear) > 45 Then
                        MyAppSettings.AutoUpdateCheckedDayOfYear = DateTime.Today.DayOfYear
                        If GlobalAppProperties.MessageBoxes.ShowConfirm("It has been a while since you checked for updates. Do you want to check for updates now?", "") Then
                            AlreLor.WinForms.HelpersUI.CheckForUpdates()
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

        ' Errors above are already handled, so the wait form is re-enabled even after a failed
        ' load.
        m_EnableWaitForm = System.Environment.UserInteractive
    End Sub

    ''' <summary>
    ''' Refills the data source gallery with legacy and external-parser formats left out when the
    ''' preferences hide them. It can be called again after those preferences change.
    ''' </summary>
    Public Sub LoadInputFormatTypes()
        LoadDataSourceTypes(galDataSourceType.Gallery, MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLegacyInputFormats), MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLogParserInputFormats), True)
    End Sub

    ''' <summary>
    ''' Async Sub, so the awaited command runs inside WorkingIndicator. Any exception it raises
    ''' comes back through the Await and is handled here instead of being lost.
    ''' </summary>
    Private Async Sub RibbonControl1_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RibbonControl1.ItemClick
        Try
            ' The command key is the item's Tag, or its Caption when the Tag is empty, as the Case
            ' labels in ExecuteCommand expect.
            Await WorkingIndicator.Current.Execute(Me, True, Sub() ExecuteCommand(If(String.IsNullOrEmpty(e.Item.Tag?.ToString()), e.Item.Caption, e.Item.Tag.ToString())), True)
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub


    Private Sub frmMain_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Another handler may already have cancelled the close; nothing is asked or saved in
            ' that case.
            If e.Cancel Then
                Return
            End If
            If Environment.UserInteractive = True Then
                ' Asks about notes only when they are dirty and not empty. Cancel keeps the window
                ' open and leaves at once, which skips the log, closing form and backup steps. Yes
                ' saves the notes, and No closes without saving.
                If GlobalAppProperties.AppForms.frmNotes.IsDirty() AndAlso GlobalAppProperties.AppForms.frmNotes.UcOutputWindow1.RichEditCtl.Text <> "" Then
                    Dim sSaveFileName = GlobalAppProperties.AppForms.frmNotes.UcOutputWindow1.RichEditCtl.Options.DocumentSaveOptions.CurrentFileName
                    Dim message As String
                    If String.IsNullOrEmpty(sSaveFileName) = False Then
                        message = String.Format("You have unsaved notes. Do you want to save the changes you made for '{0}'?", sSaveFileName)
                    Else
                        message = "Do you want to save the changes?"
                    End If
                    Dim res = GlobalAppProperties.MessageBoxes.ShowConfirmYesNoCancel(message, "")
                    If res = DialogResultEx.Cancel Then
                        e.Cancel = True
                        Return
                    ElseIf res = DialogResultEx.Yes Then
                        GlobalAppProperties.AppForms.frmNotes.SaveNotes()
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
        Try

            If MyAppSettings.WriteOutputWindowToLogFile Then
                ' Each close writes a new HTML file under DefaultUserFilesFolder\AppData, named
                ' with a 14-digit year-to-second timestamp. Closes in different seconds therefore
                ' never overwrite each other's output.
                Dim logFullTextFileName = Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "AppData", "LplOutput." & DateTime.Now.ToString("yyyyMMddHHmmss") & ".html")

                File.WriteAllText(logFullTextFileName, Me.Output.HtmlText)
            End If

            ' Command-line runs close here without the closing form or the backup check.
            If GlobalAppProperties.AppContext.CommandLine.Arguments.Count > 0 Then
                Return
            End If


            If GlobalAppProperties.LicenseHelpers.IsRegisteredProduct = False Then
                Dim closingFormMessage = ""
                ' The long message is passed only when the current minute is even; on odd minutes
                ' the closing form gets an empty message.
                If DateTime.Now.Minute Mod 2 = 0 Then
                    closingFormMessage = "There is a future in open source, and there is a future in paid closed source, but there is not really a future in free closed source. When it is open source, users are more likely to give it a try and even help where needed. When it is free but closed source, it is not sustainable. If people find bugs or need help, you will not have enough time to support them. Users will not be interested because the tool could disappear at any time. When it is paid, users are more likely to help you make it sustainable. Please order a license."
                End If

                frmClosingForm.ShowClosingForm(Me, closingFormMessage)

            End If

            ' Date.MaxValue skips the backup, and testing it first also keeps AddDays from going
            ' past the largest date and throwing. A backup last made on the 1st is due from the
            ' 11th, since 1 + 10 = 11 is not later than today.
            If MyAppSettings.LastTimeFileBackupWasMade <> Date.MaxValue AndAlso MyAppSettings.LastTimeFileBackupWasMade.AddDays(10) <= Date.Today Then
                BackupImportantData(False)
            End If

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

        ' Form services are released only when the close is actually going ahead.
        If e.Cancel = False Then
            ClearFormServices()
        End If


    End Sub


    Private Sub lnkStaticBuyUpgrade_HyperlinkClick(sender As System.Object, e As DevExpress.Utils.HyperlinkClickEventArgs) Handles lnkStaticBuyUpgrade.HyperlinkClick
        Try
            ' Opens the link target with the shell's default handler.
            Process.Start(e.Link)
        Catch exp As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(exp)
        End Try
    End Sub


    Protected Overrides Sub OnShown(e As EventArgs)
        Dim bCheckedForUpdates = False
        MyBase.OnShown(e)

        Try
            ' A null WebServer.Instance leaves the first test undecided, so the command-line value
            ' alone then decides whether StartServer is called. Any failure to start is reported
            ' and the rest of OnShown still runs.
            If WebServer.Instance?.StartServerOnProgramStarts OrElse GlobalAppProperties.AppContext.CommandLine("RunWebServer") = "true" Then
                WebServer.Instance.StartServer()
            End If
        Catch exp As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(exp)
        End Try

        Try
            ' Argument 0 is the current time, used twice: once as a short date and once as a short
            ' time. Arguments 5 and 6 are the first-run dates shown as short dates.
            Output.AppendHighlightLine(String.Format("Application {1} Version {2} started on {0:d} {0:t}. Licensed to {3}. Edition type: {4:G}. First run on {5:d} (this version on {6:d}).", Date.Now, GlobalAppProperties.AppContext.ApplicationName, GlobalAppProperties.AppContext.ApplicationVersion, GlobalAppProperties.LicenseHelpers.LicensedUserFullName, GlobalAppProperties.LicenseHelpers.EditionName, GlobalAppProperties.AppContext.Extensions.DateFirstRun.DateFirstRun, GlobalAppProperties.AppContext.Extensions.DateFirstRun.DateFirstRunLastVersion))

            If GlobalAppProperties.LicenseHelpers.IsRegisteredProduct = False Then
                ' And binds tighter than OrElse. bCheckedForUpdates stays False in this method, so
                ' the wizard opens only when MyAppSettings.IsActivated is False.
                If bCheckedForUpdates And Debugger.IsAttached OrElse MyAppSettings.IsActivated = False Then
                    Dim formActivation As New frmActivationWizard
                    If formActivation.ShowDialog() <> DialogResult.OK Then
                        ' An exit asked for while the wizard was open (a command-line run that closes the
                        ' application on finish) has already closed this window. On Windows its quit
                        ' message ends the program; Mono addresses it to the closed wizard and drops it,
                        ' so the program ends here.
                        If IsDisposed Then Environment.Exit(0)
                        GlobalProperties.MessageBoxes.ShowWarning("Failed to activate the license. Please activate the product to continue using it.", "")
                        Close()
                        Application.Exit()
                        Close()
                        Return
                    End If
                End If

                ' Registration is checked again here, after the wizard may have changed the
                ' license state.
                CheckProdutRegistrationOnLoad()
            End If

            ' Lets pending window messages, such as painting the shown form, run before the
            ' installation check and tutorial.
            Application.DoEvents()

            If MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLogParserInputFormats) = False Then
                CheckForMsLogparserInstallation()
            End If

            If GlobalAppProperties.AppContext.Extensions.DateFirstRun.IsFirstRunLatestVersion = True Then
                StartTutorial()
            End If

        Catch exp As Exception
            ' Failures in this startup block go to the debug handler rather than the application
            ' handler used elsewhere.
            GlobalAppProperties.ExceptionHandler.HandleDebugException(exp)
        End Try
    End Sub


    Private Sub nbarQueries_ElementClick(sender As Object, e As ElementClickEventArgs)
        Try
            ' Only item elements open a query; group and other elements are ignored. The item's
            ' Tag must hold a GUID string, otherwise the Guid constructor throws and the error is
            ' handled below.
            If e.Element.Style = ElementStyle.Item Then
                Dim form As frmLogReportCommand = OpenQueryForm(New Guid(e.Element.Tag.ToString()))
                If MyAppSettings.RunQueryOnOpen = True Then
                    form.RunQuery(Nothing)
                End If
            End If

        Catch exp As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(exp)
        End Try
    End Sub

    Private Sub galDataSourceType_GalleryItemClick1(sender As Object, e As GalleryItemClickEventArgs)
        Try
            ' A Tag starting with the file prefix opens that file. The literal holds two
            ' backslashes, so 11 characters are removed, and a tag "fromfile:\\C:\logs\a.log"
            ' opens "C:\logs\a.log". A Nothing Tag makes the test Nothing, which counts as False,
            ' so such an item falls through to creating a new query.
            If e.Item.Tag?.ToString().StartsWith("fromfile:\\") Then
                Dim fileName = e.Item.Tag?.ToString().Substring("fromfile:\\".Length)
                OpenFile(fileName, Nothing)
            Else
                ' The item's Value holds the input type number that NewQuery creates a query for.
                Dim enumInputType As Integer = CInt(e.Item.Value)
                NewQuery(enumInputType)
            End If
        Catch exp As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(exp)
        End Try
    End Sub

    Private Sub galSkins_GalleryItemClick(sender As System.Object, e As DevExpress.XtraBars.Ribbon.GalleryItemClickEventArgs) Handles galMenuSkins.GalleryItemClick
        Try
            ' The clicked skin's Tag is stored as the application style; a failure here is only a
            ' warning.
            MyAppSettings.ApplicationStyle = CStr(e.Item.Tag)

        Catch exp As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException(exp)
        End Try
    End Sub

    Private Sub galSkinPalette_ItemClick(sender As System.Object, e As DevExpress.XtraBars.Ribbon.GalleryItemClickEventArgs) Handles galPalleteSkins.GalleryItemClick
        Try
            ' The palette name in the item's Tag is stored in settings.
            MyAppSettings.ApplicationStylePalette = CStr(e.Item.Tag)
        Catch exp As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(exp)
        End Try
    End Sub


    Private Sub frmMain_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' Each dropped path is opened in turn through OpenFile, in the order the drop supplied
        ' them.
        Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop, True), String())
        For Each droppedFile As String In files
            OpenFile(droppedFile, Nothing)
        Next
    End Sub

    Private Sub frmMain_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Only file drops get the Copy effect. Any other data keeps the default effect, so it
        ' cannot be dropped and DragDrop never sees it.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub


End Class
