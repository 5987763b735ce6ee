' Fills the output-format gallery, creates new queries from the chosen data-source type, switches
' between touch and desktop styles, backs up user files to a dated zip and runs the step-by-step
' guide for the main form. NewQuery adds a row to the shared m_QueriesSet and opens it in a
' command form. It then marks the matching gallery item, copies that item's image and description
' onto btnNew, and saves the type as "LastQueryTypeUsed". The guide is built on first use and
' calls back into SetLesson for each step and TutorialFinished at the end, which drops it and
' opens a sample query. BackupImportantData runs its file work on a background task.
Imports System.IO
Imports System.Threading.Tasks
Imports DevExpress.Compression
Imports DevExpress.Utils.VisualEffects
Imports AlreLor.WinForms.WinHelpers
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.Services
Imports AlreLor.Services.UI
Imports AlreLor.Services.Logging
Imports AlreLor.LplTextEditor.SyntaxEditor
Imports AlreLor.WinForms.Services
Imports AlreLor.Utilities
Imports AlreLor.Extensions

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Private Members"
#End Region

#Region " Form Controls "
#End Region


#Region " Query Types ListBox "
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Rebuilds the gallery with one group per category, created the first time an enum value maps
    ''' to it. Groups therefore appear in the order their first member occurs in
    ''' DataFactory.OutputTypes.
    ''' </summary>
    Public Shared Sub LoadOutputTypes(gal As DevExpress.XtraBars.Ribbon.Gallery.BaseGallery)
        gal.Groups.Clear()
        gal.ColumnCount = 4
        gal.FixedImageSize = False
        gal.ShowItemText = True
        gal.ImageSize = New Size(32, 32)
        gal.RowCount = 5
        gal.ItemCheckMode = DevExpress.XtraBars.Ribbon.Gallery.ItemCheckMode.SingleRadio
        gal.DrawImageBackground = False
        gal.ItemImageLocation = DevExpress.Utils.Locations.Left
        ' Holds category captions in the same order as gal.Groups, so a caption's index here is
        ' also its group's index. This holds only because the groups were just cleared and are
        ' added only together with an entry here.
        Dim categories As New List(Of String)
        gal.Groups.Clear()
        Dim item As DevExpress.XtraBars.Ribbon.GalleryItem
        Dim group As DevExpress.XtraBars.Ribbon.GalleryItemGroup
        For Each nEnumValue As Integer In [Enum].GetValues(GetType(DataFactory.OutputTypes))
            Dim enumValue As DataFactory.OutputTypes = CType(nEnumValue, DataFactory.OutputTypes)
            ' Values not matched below fall into "Other" with image 19. For example, CSVO goes to
            ' "Generic Text File Output Formats" with image 20, and CHARTO goes to
            ' "Special-purpose Output Formats" with image 4.
            Dim category As String = "Other"
            Dim imageIndex As Integer = 19
            Select Case enumValue
                Case DataFactory.OutputTypes.CSVO, DataFactory.OutputTypes.IISO, DataFactory.OutputTypes.TPLO, DataFactory.OutputTypes.TSVO, DataFactory.OutputTypes.W3CO, DataFactory.OutputTypes.XMLO, DataFactory.OutputTypes.NAT
                    category = "Generic Text File Output Formats"
                    imageIndex = 20
                Case DataFactory.OutputTypes.SQLO, DataFactory.OutputTypes.SYSLOGO, DataFactory.OutputTypes.CHARTO
                    category = "Special-purpose Output Formats"
                    imageIndex = 4
            End Select
            If categories.IndexOf(category) < 0 Then
                group = New DevExpress.XtraBars.Ribbon.GalleryItemGroup
                group.Caption = category
                gal.Groups.Add(group)
                categories.Add(category)
            Else
                ' Reuses the existing group through the index shared with categories.
                group = gal.Groups(categories.IndexOf(category))
            End If
            item = New DevExpress.XtraBars.Ribbon.GalleryItem
            ' The caption is the enum's description attribute, wrapped at 20 characters so it fits
            ' beside the 32x32 image.
            item.Caption = EnumDescriptionAttribute.GetEnumDescription(enumValue).WordWrap(20)
            ' The "d" format stores the numeric value as a string, so a member whose value is 3
            ' gets Tag and Value "3". NewQuery finds gallery items the same way, by matching
            ' against a numeric string.
            item.Tag = enumValue.ToString("d")
            item.Image = ImgListQueryTypes.Images(imageIndex)
            item.Value = enumValue.ToString("d")
            group.Items.Add(item)
        Next
    End Sub

#End Region

#Region "Query Toolbar"
    ''' <summary>
    ''' QueryType is the numeric DataFactory.InputTypes value. The gallery item whose Value equals
    ''' QueryType.ToString must exist, because its image and checked state are used below.
    ''' </summary>
    Private Sub NewQuery(QueryType As Integer)
        ' The Log Parser install check runs only for formats that need it, and only when those
        ' formats are not hidden by preference.
        If Not MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.HideLogParserInputFormats) AndAlso DataFactory.IsMsLogParserFormat(CType(QueryType, DataFactory.InputTypes)) Then
            CheckForMsLogparserInstallation()
        End If

        ' The wait form is shown through a null-conditional call, so nothing appears when AppForms
        ' is Nothing. Finally closes it even if building or opening the query throws.
        Try
            WinForms.GlobalProperties.AppForms?.ShowWaitForm(Nothing, Nothing)
            Dim frmQueryCmd As New frmLogReportCommand
            ' The new row lives in the shared m_QueriesSet. IsNewQuery is set before AddNew.
            Dim lqQuery As New DataLayer.LplQuries(m_QueriesSet)
            lqQuery.IsNewQuery = True
            lqQuery.AddNew()
            lqQuery.fld_QueryType = QueryType
            ' Every branch, including Case Else, uses the same rule. Users who are not power users
            ' get the sample comment and sample query for the type, and power users get a bare
            ' "SELECT * FROM ".
            Select Case CType(QueryType, DataFactory.InputTypes)
                Case DataFactory.InputTypes.VbDotNetDataSource
                    If MyAppSettings.IsNotPowerUser Then
                        lqQuery.fld_Query = DataFactory.GetSampleComment(CType(lqQuery.fld_QueryType, DataFactory.InputTypes)) & vbCrLf & DataFactory.GetSampleQuery(CType(lqQuery.fld_QueryType, DataFactory.InputTypes))
                    Else
                        lqQuery.fld_Query = "SELECT * FROM "
                    End If
                Case DataFactory.InputTypes.CsDotNetDataSource
                    If MyAppSettings.IsNotPowerUser Then
                        lqQuery.fld_Query = DataFactory.GetSampleComment(CType(lqQuery.fld_QueryType, DataFactory.InputTypes)) & vbCrLf & DataFactory.GetSampleQuery(CType(lqQuery.fld_QueryType, DataFactory.InputTypes))
                    Else
                        lqQuery.fld_Query = "SELECT * FROM "
                    End If
                Case DataFactory.InputTypes.PowerShellScript
                    If MyAppSettings.IsNotPowerUser Then
                        lqQuery.fld_Query = DataFactory.GetSampleComment(CType(lqQuery.fld_QueryType, DataFactory.InputTypes)) & vbCrLf & DataFactory.GetSampleQuery(CType(lqQuery.fld_QueryType, DataFactory.InputTypes))
                    Else
                        lqQuery.fld_Query = "SELECT * FROM "
                    End If
                Case Else
                    If MyAppSettings.IsNotPowerUser Then
                        lqQuery.fld_Query = DataFactory.GetSampleComment(CType(lqQuery.fld_QueryType, DataFactory.InputTypes)) & vbCrLf & DataFactory.GetSampleQuery(CType(lqQuery.fld_QueryType, DataFactory.InputTypes))
                    Else
                        lqQuery.fld_Query = "SELECT * FROM "
                    End If
            End Select

            ' The name counts the open tabbed documents. With two documents open, the new query is
            ' named "New Query 3".
            lqQuery.fld_QueryName = "New Query " & (TabbedView1.Documents.Count + 1)
            frmQueryCmd.Query = lqQuery
            ' The form is opened before the ribbon switches to its page, because pageQuery belongs
            ' to frmQueryCmd.
            GlobalAppProperties.AppForms.OpenForm(frmQueryCmd, True)
            Ribbon.SelectedPage = frmQueryCmd.pageQuery

            ' Marks the used type in the gallery and makes btnNew show that type's image,
            ' description and hint. Clicking btnNew again therefore repeats the last choice.
            Dim item As DevExpress.XtraBars.Ribbon.GalleryItem = galDataSourceType.Gallery.GetItemByValue(QueryType.ToString)
            item.Checked = True
            btnNew.Glyph = item.Image
            btnNew.LargeGlyph = btnNew.Glyph
            btnNew.Description = EnumDescriptionAttribute.GetEnumDescription(CType(QueryType, DataFactory.InputTypes))
            btnNew.Hint = btnNew.Description
            GlobalAppProperties.AppStateService.SetValue("LastQueryTypeUsed", QueryType)
            ' Non-power users get the properties pane at index 0 opened for script types and MySQL
            ' every time. For TSQL and OLEDB it opens only while the stored connection string is
            ' empty.
            If MyAppSettings.IsNotPowerUser Then
                Select Case QueryType
                    Case DataFactory.InputTypes.VbDotNetDataSource, DataFactory.InputTypes.PowerShellScript, DataFactory.InputTypes.CsDotNetDataSource
                        frmQueryCmd.ShowQueryProperties(0)
                    Case DataFactory.InputTypes.TSQL
                        If MyAppSettings.OtherOptions.SqlServerConnectionString = "" Then
                            frmQueryCmd.ShowQueryProperties(0)
                        End If
                    Case DataFactory.InputTypes.OLEDB
                        If MyAppSettings.OtherOptions.OLEDBConnectionString = "" Then
                            frmQueryCmd.ShowQueryProperties(0)
                        End If
                    Case DataFactory.InputTypes.ADSI
                        If MyAppSettings.OtherOptions.OLEDBConnectionString = "" Then
                            frmQueryCmd.ShowQueryProperties(0)
                        End If
                    Case DataFactory.InputTypes.MySQL
                        frmQueryCmd.ShowQueryProperties(0)
                End Select
            End If
        Finally
            WinForms.GlobalProperties.AppForms?.CloseWaitForm()
        End Try
    End Sub

    ''' <summary>
    ''' DevExpress WindowsFormsSettings are process-wide, so this switches touch, scroll and
    ''' popup-menu behavior for every DevExpress control, not just this form.
    ''' </summary>
    Public Sub SetTabletMode()
        If MyAppSettings.TabletMode Then
            RibbonControl1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.TabletOffice
            DevExpress.XtraEditors.WindowsFormsSettings.TouchUIMode = DevExpress.LookAndFeel.TouchUIMode.True
            DevExpress.XtraEditors.WindowsFormsSettings.ScrollUIMode = DevExpress.XtraEditors.ScrollUIMode.Touch
            DevExpress.XtraEditors.WindowsFormsSettings.PopupMenuStyle = DevExpress.XtraEditors.Controls.PopupMenuStyle.RadialMenu
        Else
            RibbonControl1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2013
            DevExpress.XtraEditors.WindowsFormsSettings.TouchUIMode = DevExpress.LookAndFeel.TouchUIMode.False
            DevExpress.XtraEditors.WindowsFormsSettings.ScrollUIMode = DevExpress.XtraEditors.ScrollUIMode.Desktop
            DevExpress.XtraEditors.WindowsFormsSettings.PopupMenuStyle = DevExpress.XtraEditors.Controls.PopupMenuStyle.Classic
        End If
    End Sub

    ''' <summary>
    ''' With bCheckFileChanges True, only files written after
    ''' MyAppSettings.LastTimeFileBackupWasMade go into the zip. With False, every file found is
    ''' included. The zip is written only if at least one file was added.
    ''' </summary>
    Public Sub BackupImportantData(bCheckFileChanges As Boolean)
        Try
            ' The work runs on a started Task and the method returns at once. The outer Catch sees
            ' only failures in creating or starting the task, not errors inside its body.
            Dim tsk As New Task(Sub()
                                    Using zipArchive As New ZipArchive()
                                        ' Three fixed files are listed first, followed by every
                                        ' file found in the RegExData, Favorites and Plugins
                                        ' subfolders of the user files folder.
                                        Dim lstFilesToBackup = New List(Of String) From {MyAppSettings.DefaultQuerySet, IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "CodeSnippets.xml"), IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Constants.xml")}
                                        Try
                                            ' A missing or unreadable subfolder throws here. The
                                            ' exception is swallowed, so that folder is simply
                                            ' left out.
                                            lstFilesToBackup.AddRange(IO.Directory.GetFiles(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "RegExData\"), "*.*"))
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            lstFilesToBackup.AddRange(IO.Directory.GetFiles(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Favorites\"), "*.*"))
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            lstFilesToBackup.AddRange(IO.Directory.GetFiles(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Plugins\"), "*.*"))
                                        Catch ex As Exception

                                        End Try

                                        Dim bSomethingIsChanged As Boolean = False
                                        For Each strFile As String In lstFilesToBackup
                                            Try
                                                ' A file older than the last backup is skipped only
                                                ' in check mode. Any exception for a single file,
                                                ' from reading its time or adding it, skips just
                                                ' that file.
                                                If bCheckFileChanges AndAlso IO.File.GetLastWriteTime(strFile) < MyAppSettings.LastTimeFileBackupWasMade Then
                                                    Continue For
                                                End If
                                                bSomethingIsChanged = True
                                                zipArchive.AddFile(strFile)
                                            Catch ex As Exception

                                            End Try
                                        Next

                                        If bSomethingIsChanged Then
                                            If Not Directory.Exists(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Backup")) Then
                                                Helpers.CreateFolderRecursive(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Backup"))
                                            End If
                                            ' The name uses only today's date in yyyy-MM-dd form,
                                            ' so a second backup on the same day targets the same
                                            ' path.
                                            zipArchive.Save(IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Backup\" & "LplBackup." & Date.Today.ToString("yyyy-MM-dd") & ".zip"))
                                        End If
                                    End Using
                                End Sub)
            tsk.Start()
        Catch exM As Exception
            GlobalAppProperties.ExceptionHandler.HandleWarningException(exM)
        End Try
    End Sub
#End Region

#Region "Form Loading and control/settings initial"
    ''' <summary>
    ''' Applies the editor settings and scales the default and menu fonts by
    ''' MyAppSettings.ChangeTextSizeInPercents.
    ''' </summary>
    Private Sub ApplyApplicationSettings()
        ucLplTextEditor.EnableCodeCompletion = MyAppSettings.EnableCodeCompletionInTextEditor
        ' When the query editor is hidden, the output window is hidden as well, and its show/hide
        ' button is disabled so it can't be reopened.
        If MyAppSettings.HideQueryEditor Then
            pnlOutputWindow.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden
            btnShowHideOutputWindow.Enabled = False
        Else
            btnShowHideOutputWindow.Enabled = True
        End If

        ucLplTextEditor.ChangeTextSizeInPercents = MyAppSettings.ChangeTextSizeInPercents
        Dim currFnt As Font = DevExpress.XtraEditors.WindowsFormsSettings.DefaultFont
        ' The new size is based on m_DefaultFontSize, not on the current font's size, so calling
        ' this again doesn't compound. For example, a default of 8.25 at 20 percent gives 8.25 +
        ' 1.65 = 9.9, while a negative percentage shrinks the font.
        Dim newFnt As New Font(currFnt.FontFamily, m_DefaultFontSize + (m_DefaultFontSize * MyAppSettings.ChangeTextSizeInPercents / 100), currFnt.Style, currFnt.Unit, currFnt.GdiCharSet, currFnt.GdiVerticalFont)
        DevExpress.XtraEditors.WindowsFormsSettings.DefaultFont = newFnt
        currFnt = Nothing
        Dim currMenuFnt As Font = DevExpress.XtraEditors.WindowsFormsSettings.DefaultMenuFont
        ' The menu font is scaled the same way, using its own stored default
        ' m_DefaultMenuFontSize.
        Dim newMenuFnt As New Font(currMenuFnt.FontFamily, m_DefaultMenuFontSize + (m_DefaultMenuFontSize * MyAppSettings.ChangeTextSizeInPercents / 100), currMenuFnt.Style, currMenuFnt.Unit, currMenuFnt.GdiCharSet, currMenuFnt.GdiVerticalFont)
        DevExpress.XtraEditors.WindowsFormsSettings.DefaultMenuFont = newMenuFnt
        currMenuFnt = Nothing
    End Sub

#End Region

#Region "Privates/misc"
    ''' <summary>
    ''' The output window logger is created and added only when a current MultiLogger exists. The
    ''' alert and report-saved providers are registered either way.
    ''' </summary>
    Private Sub SetServices()
        Dim l As Services.Logging.MultiLogger = Services.Logging.MultiLogger.GetCurrentMultiLogger
        If l IsNot Nothing Then
            m_OutputLoggerService = Output.CreateLoggerService()
            l.AddLogger(m_OutputLoggerService)
        End If
        ServiceProviders.Instance.SetProvider(CType(New XtraAlertNotificationsService(Me), IAlertNotfications))
        ServiceProviders.Instance.SetProvider(CType(New ReportFileSavedToOutputWiondowService(m_Output), IReportFileSaved))
        ' The ribbon gallery, ribbon icon and bar icon scaling all follow the single ScaleIcons
        ' preference, because the last two copy the first.
        DefaultBarAndDockingController1.Controller.PropertiesRibbon.ScaleGalleryItems = MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.ScaleIcons)
        DefaultBarAndDockingController1.Controller.PropertiesRibbon.ScaleIcons = DefaultBarAndDockingController1.Controller.PropertiesRibbon.ScaleGalleryItems
        DefaultBarAndDockingController1.Controller.PropertiesBar.ScaleIcons = DefaultBarAndDockingController1.Controller.PropertiesRibbon.ScaleGalleryItems
    End Sub

    Private Sub ClearFormServices()
        Try
            Dim l As Services.Logging.MultiLogger = Services.Logging.MultiLogger.GetCurrentMultiLogger
            If l IsNot Nothing Then
            End If
        Catch exM As Exception
            ' Exceptions are shown in a message box only while a debugger is attached. Otherwise
            ' they are swallowed.
            If Diagnostics.Debugger.IsAttached Then
                MsgBox(exM)
            End If
        End Try
    End Sub
#End Region

#Region "Guide"

    ''' <summary>
    ''' The guide is built once, with SetLesson as its per-step callback and TutorialFinished as its
    ''' end callback, then started at step 0. TutorialFinished clears the field, so the next call
    ''' builds a fresh guide.
    ''' </summary>
    Public Sub StartTutorial()
        Try
            If m_StepByStepGuide Is Nothing Then
                m_StepByStepGuide = New WinForms.StepByStepGuide(GlobalAppProperties.AppForms?.AppMainForm, "Main", Sub(i) SetLesson(i), Sub() TutorialFinished(), Nothing, MyAppSettings.ChangeTextSizeInPercents)
            End If
            m_StepByStepGuide.StartTutorial(0)
        Catch exM As Exception
            ' A failure to build or start the guide is reported as a warning rather than raised to
            ' the caller.
            GlobalAppProperties.ExceptionHandler.HandleWarningException("Sorry. I cannot start the guide.", exM)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' The guide passes a zero-based step index, which is shifted by one to match the case labels.
    ''' For example, index 0 becomes case 1 and points at the header of pnlQueries on the first
    ''' ribbon page.
    ''' </summary>
    Public Sub SetLesson(index As Integer)
        Select Case index + 1
            Case 1
                RibbonControl1.SelectedPage = RibbonControl1.Pages(0)
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Right
                m_StepByStepGuide.TargetElementRegion = TargetElementRegion.Header
                m_StepByStepGuide.TargetElement = pnlQueries
            Case 2, 3
                RibbonControl1.SelectedPage = grpActions.Page
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Right
                m_StepByStepGuide.TargetElement = grpActions
            Case 4
                RibbonControl1.SelectedPage = grpHelp.Page
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Left
                m_StepByStepGuide.TargetElement = grpHelp
            Case 5
                RibbonControl1.SelectedPage = grpHelp.Page
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Left
                m_StepByStepGuide.TargetElement = grpHelp

            Case 6, 7
                RibbonControl1.SelectedPage = RibbonControl1.Pages(0)
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Right
                m_StepByStepGuide.TargetElement = pnlQueries

            Case 8
                RibbonControl1.SelectedPage = RibbonControl1.Pages(0)
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Right
                m_StepByStepGuide.TargetElement = pnlQueries

            Case 9
                RibbonControl1.SelectedPage = grpManage.Page
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Left
                m_StepByStepGuide.TargetElement = grpManage

            Case 10
                RibbonControl1.SelectedPage = grpWindows.Page
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Left
                m_StepByStepGuide.TargetElement = grpWindows

            Case 11
                RibbonControl1.SelectedPage = grpTools.Page
                m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Left
                m_StepByStepGuide.TargetElement = grpTools
            Case 12, 13
                ' Steps 12 and 13 change the page and target only while the registration group is
                ' visible. Otherwise the guide keeps the target it had from the previous step.
                If grpRegistration.Visible Then
                    RibbonControl1.SelectedPage = grpRegistration.Page
                    m_StepByStepGuide.FlyoutLocation = GuideFlyoutLocation.Left
                    m_StepByStepGuide.TargetElement = grpRegistration
                End If
            Case Else
                ' Any index outside 0 to 12, including a negative one, throws. A guide with more
                ' than 13 steps would stop at the fourteenth.
                Throw New ArgumentOutOfRangeException("No lesson at position " & index.ToString)
        End Select
    End Sub

    ''' <summary>
    ''' Clearing the field first lets StartTutorial create a new guide later. The method then opens
    ''' a sample Windows event-log query and starts that form's own tutorial.
    ''' </summary>
    Private Sub TutorialFinished()
        m_StepByStepGuide = Nothing
        Dim lqQuery As New DataLayer.LplQuries(m_QueriesSet)
        lqQuery.AddNew()

        Dim QueryType As DataFactory.InputTypes = DataFactory.InputTypes.WindowsEventLogEx
        lqQuery.fld_QueryType = QueryType
        ' The description attribute puts the query type's readable name into the leading comment.
        Dim strComment As String = $"-- This is a simple ""{EnumDescriptionAttribute.GetEnumDescription(QueryType)}"" query to show you the basics of Log Parser SQL, such as filtering and grouping Windows events."
        ' The script holds three statements separated by GO, each headed by a "-- TABLE NAME:"
        ' comment. They count System events from the last three days by type, with an integer
        ' percentage from PROPCOUNT, list up to 100 recent non-Information events, and list log
        ' names that have records.
        Dim strQuery As String = vbCrLf & "-- TABLE NAME: Events Count" & vbCrLf & vbCrLf & "SELECT " & vbCrLf & "    EventTypeName, " & vbCrLf & "    COUNT(*) AS [Number of events], " & vbCrLf & "    TO_INT(MUL(PROPCOUNT(*), 100.0)) AS Percent" & vbCrLf & "FROM " & vbCrLf & "    System " & vbCrLf & "WHERE " & vbCrLf & "    TimeCreated >= TO_LOCALTIME(SUB(SYSTEM_TIMESTAMP(), TIMESTAMP('3','d'))) -- Retrieve events generated in the past 3 days" & vbCrLf & "GROUP BY  " & vbCrLf & "    EventTypeName" & vbCrLf & "ORDER BY " & vbCrLf & "    [Number of events] DESC" & vbCrLf & "    " & vbCrLf & "GO" & vbCrLf & vbCrLf & "-- TABLE NAME: System Events" & vbCrLf & vbCrLf & "SELECT TOP 100 * " & vbCrLf & "FROM System " & vbCrLf & "WHERE TimeCreated >= TO_LOCALTIME(SUB(SYSTEM_TIMESTAMP(), TIMESTAMP('3','d')))" & vbCrLf & "  AND EventTypeName <> 'Information' -- Filter Information events" & vbCrLf & vbCrLf & "GO" & vbCrLf & vbCrLf & "-- TABLE NAME: System Log Names" & vbCrLf & vbCrLf & "SELECT * " & vbCrLf & "FROM lognames " & vbCrLf & "WHERE RecordCount > 0" & vbCrLf
        lqQuery.fld_Query = strComment & vbCrLf & strQuery
        ' Grid, chart and dashboard flags are all set, so the sample shows each result view.
        lqQuery.SetFlag(LplQuries.QueryFlags.DisplayGrid)
        lqQuery.SetFlag(LplQuries.QueryFlags.DisplayChart)
        lqQuery.SetFlag(LplQuries.QueryFlags.DisplayDashboard)
        lqQuery.fld_QueryName = "Guide Sample 1"
        ' OpenQueryForm must return the opened form, because its tutorial is started straight
        ' away.
        OpenQueryForm(lqQuery).StartTutorial()

    End Sub
#End Region

#Region "Load Navigation Bar"
    ''' <summary>
    ''' Omitting the argument passes Guid.Empty, which the navigation bar receives as the group to
    ''' select.
    ''' </summary>
    Public Sub LoadQueries(Optional selectedGroupId As Guid = Nothing)
        UcQueriesNavBar1.LoadQueries(selectedGroupId)
    End Sub

#End Region


    ''' <summary>
    ''' Shared, so it can run before any query form exists. It does nothing when DataFactory reports
    ''' that Log Parser is installed.
    ''' </summary>
    Public Shared Sub CheckForMsLogparserInstallation()
        If Not DataFactory.CheckForLogParserInstallation Then
            Dim strInstallerPath As String = Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Tools\logparser.msi")
            Dim strHtmlEncodedPath As String = StringHelpers.HtmlEncode(strInstallerPath)
            Dim sMsg As String = "<b>Important: Microsoft Log Parser 2.2 is not installed on your system.</b><br/><br/>" &
            "The Log Parser engine is <b>required</b> for full functionality of Log Parser Lizard. You can still use many features (for example, MS SQL Server), but installing Log Parser is recommended to get the most out of Log Parser Lizard. Without it, you may see ""Missing COM Class ID"" errors while using LPL.<br/><br/>" &
            "You can install Log Parser 2.2 from the official Microsoft download page: <href=https://www.microsoft.com/download/en/details.aspx?displaylang=en&id=24659>Microsoft site</href>.<br/><br/>" &
            "For convenience, the installer is already <href=showinfolder:{0}>downloaded</href>. Click <href=start:{0}>Start installation wizard</href> to install it now.<br/><br/>" &
            "Do you want to install Microsoft Log Parser 2.2 now?"

            ' The {0} placeholders receive the HTML-encoded installer path for the showinfolder:
            ' and start: links. Any literal brace later added to this message would need to be
            ' doubled.
            sMsg = String.Format(sMsg, strHtmlEncodedPath)

            Dim res As DialogResult = WinForms.frmQuestionHtmlForm.ShowQuestionDialog(Nothing, sMsg, "Microsoft Log Parser 2.2 is not installed")
            ' Yes launches the unencoded installer path through the shell.
            If res = DialogResult.Yes Then
                Process.Start(strInstallerPath)
            End If
        End If
    End Sub

    Private Sub CreateDbConnectionStringAndCopyToClipboard()
        Dim lplConnectionString As String = WinForms.CommonUiDialogs.ShowConnectionStringDialogMsSqlAndOleDb("")
        ' Only a non-Nothing result from the dialog is copied to the clipboard and echoed in an
        ' info box.
        If lplConnectionString IsNot Nothing Then
            ClipboardThreadSafe.SetText(lplConnectionString)
            GlobalAppProperties.MessageBoxes.ShowInfo("The following connection string was copied to the clipboard:" & vbCrLf & lplConnectionString, "")
        End If
    End Sub
End Class
