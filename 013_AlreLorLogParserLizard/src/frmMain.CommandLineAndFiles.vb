' Handles main-form startup and file opening: it shows the license or trial state in the
' buy/upgrade link, turns command-line arguments into run parameters, constants, a query set and
' opened query windows, and opens files of many extensions in the matching MDI child form.
' ProcessCommandLine builds one RunQueryParameters object and passes it to OpenFile and to the
' forms that OpenQueryForm returns. OpenQueryForm, OpenQuerySet and the command-line "qset" option
' share the m_QueriesSet field. The shared LoadDataSourceTypes fills a ribbon gallery with input
' formats grouped by category, with favorites first and legacy formats last.
Imports Microsoft.Win32
Imports AlreLor.Utilities
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports AlreLor.LogParserLizard.My
Imports System.IO
Imports DevExpress.XtraGauges.Win
Imports DevExpress.Utils
Imports System.Drawing.Imaging
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraLayout
Imports AlreLor.LogParserLizard.DataLayer.AbstractClasses
Imports AlreLor.LogParserLizard.DataLayer
Imports DevExpress.XtraPivotGrid
Imports AlreLor.Windows32
Imports DevExpress.XtraBars
Imports AlreLor.WinForms
Imports DevExpress.XtraScheduler
Imports DevExpress.Snap.Core.Options
Imports DevExpress.DashboardCommon
Imports DevExpress.DashboardWin
Imports AlreLor.Services
Imports AlreLor.Services.UI
Imports AlreLor.Services.RunningApplication
Imports AlreLor.RunningApplication

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Members"

#End Region

#Region "Properties"

#End Region

#Region "Command Line and frmMain Initialization"

    ''' <summary>
    ''' Sets the registration group and the buy/upgrade link from the license state. Registered
    ''' users get the edition name as the caption. Unregistered users get a trial-days line in
    ''' Output and an activation link. The feedback text and the customer glyph are then applied on
    ''' both paths. Any exception is only reported as a warning, so form load goes on, but the link
    ''' may be left half set.
    ''' </summary>
    Private Sub CheckProdutRegistrationOnLoad()
        Try
            'HR#407
            If(CommonServiceProviders.AppContext.Extensions.License.IsRegisteredProduct)
                                                                
                ' The registration group is shown only for the personal license; every other
                ' registered edition hides it.
                grpRegistration.Visible = (CommonServiceProviders.AppContext.Extensions.License.LicenseType = ILicenseHelpersService.LicenseTypeEnum.License_Personal)
                
                lnkStaticBuyUpgrade.Caption = CommonServiceProviders.AppContext.Extensions.License.EditionName
                
                lnkStaticBuyUpgrade.Hint = $"Thank you for using {GlobalAppProperties.AppContext.ApplicationName}."
                ' Only the personal license gets the activation link markup appended to its
                ' edition caption, along with the non-commercial note in the hint.
                If(CommonServiceProviders.AppContext.Extensions.License.LicenseType = ILicenseHelpersService.LicenseTypeEnum.License_Personal)
                    lnkStaticBuyUpgrade.Caption &= ". <href=" & MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.LocalValues_AccountSettings) & ">Activate premium features</href>"
                    lnkStaticBuyUpgrade.Hint &= ". For private, non-commercial use only. Some features are not available. Click here to order a full professional license."
                End If
                
            Else
                                       
                ' Days left = first-run date of the last major version + trial period - today. For
                ' example, a first run 10 days ago with a 30-day trial prints 20. After expiry the
                ' number is negative and is printed as it is.
                Output.AppendLine(String.Format("Free trial expires in {0} days.", CommonServiceProviders.AppContext.Extensions.DateFirstRun.DateFirstRunLastMajorVersion.AddDays(GlobalAppProperties.AppContext.Extensions.TrialPeriod).Subtract(Date.Today).Days), Nothing)
                
                lnkStaticBuyUpgrade.Caption = "<href=" & MarketingHelpers.GetUrl(IMarketingHelperService.MarketingHelperType.LocalValues_AccountSettings) & ">Activate premium features</href>"
                
                lnkStaticBuyUpgrade.Hint = $"Click here to register your copy and support future development of {GlobalAppProperties.AppContext.ApplicationName}. Use your license key from our online shop to unlock the features and remove the offer dialog boxes. Thank you for trying {GlobalAppProperties.AppContext.ApplicationName} :)"
                ' The warning glyph does not last, because the customer glyph set after the If
                ' replaces it.
                lnkStaticBuyUpgrade.Glyph = DevExpress.Images.ImageResourceCache.Default.GetImageById("warning", DevExpress.Utils.Design.ImageSize.Size32x32, DevExpress.Utils.Design.ImageType.GrayScaled)
            End If
            
            'HR#578
            lnkStaticBuyUpgrade.Hint &= $" Our goal is to continuously improve our software and services, and your input is essential. We welcome all feedback—suggestions and complaints help us improve, and compliments keep us motivated. Share your experience with {GlobalAppProperties.AppContext.ApplicationName} with your network: post on Facebook, Post on X your thoughts, blog about it, and mention it where relevant. Your support is appreciated."
            ' Runs after both branches, so the link always ends with the customer glyph and the
            ' feedback sentence appended to its hint.
            lnkStaticBuyUpgrade.Glyph = DevExpress.Images.ImageResourceCache.Default.GetImageById("customer", DevExpress.Utils.Design.ImageSize.Size32x32, DevExpress.Utils.Design.ImageType.GrayScaled)
            
        Catch ex As Exception
            CommonServiceProviders.ExceptionHandler.HandleWarningException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the startup arguments in a fixed order: flags, output, auto-run, query set,
    ''' constants, run modes, file, then qid. The query set must be loaded before the qid lookups,
    ''' because OpenQueryForm reads m_QueriesSet. p.Run must be set before the file and qid steps,
    ''' because they run queries only when it is True. Returns False only when there are no
    ''' arguments.
    ''' </summary>
    Private Function ProcessCommandLine() As Boolean
        
        Dim CmdLine As CommandLineArguments = GlobalAppProperties.AppContext.CommandLine
        
        Dim CmdLineArguments As List(Of KeyValuePair(Of String, String)) = CmdLine.Arguments
        ' With a missing or empty argument list nothing below runs, and no form is opened.
        If CmdLineArguments Is Nothing OrElse CmdLineArguments.Count = 0 Then
            Return False
        End If
        
        Dim p As New RunQueryParameters
        Dim str As String = Nothing
        Dim flags As Long = 0
        Dim ParamType As Type = GetType(RunQueryParameters.RunQueryParametersFlags)
        ' Each member of RunQueryParametersFlags is looked up by its exact name. Only the literal
        ' lower-case value "true" sets its bit, so "True" or "1" are ignored. For example, members
        ' worth 1 and 4, both given "true", give flags = 5.
        For Each l As Long In [Enum].GetValues(ParamType)
            Dim name As String = [Enum].GetName(ParamType, l)
            str = CmdLine(name)
            If str IsNot Nothing Then
                If str = "true" Then
                    flags = flags Or l
                End If
            End If
        Next
        p.Flags = flags
        
        str = CmdLine("outdir")
        If str IsNot Nothing Then p.OutputFolder = str
        str = CmdLine("outfname")
        If str IsNot Nothing Then p.OutputFileName = str
        str = CmdLine("runcmd")
        If str IsNot Nothing Then p.RunThisCommandAfterEachFileIsCreated = str
        
        ' Unlike the flags, these go through CBool and CInt, so "True", "false" or "30" are
        ' accepted. A value that cannot convert, such as "yes", throws InvalidCastException out of
        ' this method.
        str = CmdLine("AutoRun")
        If str IsNot Nothing Then p.AutoRun = CBool(str)
        str = CmdLine("AutoRunIntervalInSec")
        If str IsNot Nothing Then p.AutoRunIntervalInSec = CInt(str)
        str = CmdLine("AutoRunStopAfter")
        If str IsNot Nothing Then p.AutoRunStopAfter = CInt(str)
        str = CmdLine("AutoRunStopOnError")
        If str IsNot Nothing Then p.AutoRunStopOnError = CBool(str)
        
        ' "default" (any case, trimmed) keeps the current set. "sql" only sets the shared
        ' LoadFromSQL switch and does not reload. Any other value is taken as a set file: it
        ' replaces m_QueriesSet, which is then reloaded with Guid.Empty.
        str = CmdLine("qset")
        If str IsNot Nothing Then
            If str.ToLower.Trim = "default" Then
                'Do Nothing
            ElseIf str.ToLower.Trim = "sql" Then
                QueriesSet.LoadFromSQL = True
            Else
                m_QueriesSet = New QueriesSet(str)
                LoadQueries(Guid.Empty)
            End If
        End If 
        
        ' "const" may be given many times. Each value is split at its first "=", so "DIR=C:\a=b"
        ' gives key DIR and value "C:\a=b". IndexOf > 0 also rejects an empty key, so "=x" and
        ' "abc" both show the syntax error and are skipped.
        For Each oKvp As KeyValuePair(Of String, String) In CmdLineArguments
            If oKvp.Key = "const" Then
                If oKvp.Value.IndexOf("=") > 0 Then
                    Dim strKey As String = oKvp.Value.Substring(0, oKvp.Value.IndexOf("="))
                    Dim strValue As String = oKvp.Value.Substring(oKvp.Value.IndexOf("=") + 1)
                    LogParserConstants.Current.SetConstant(strKey, strValue)
                Else
                    GlobalAppProperties.MessageBoxes.ShowError("Invalid constant syntax (KEY=VALUE): " & oKvp.Value, "")
                End If
            End If
        Next
        
        ' Both "run" and "runwebserver" minimize the main window, and each counts only for the
        ' exact value "true".
        If CmdLine("run") IsNot Nothing Then
            If CmdLine("run") = "true" 
                p.Run = True
                Me.WindowState = FormWindowState.Minimized
            End If
        End If

        If CmdLine("runwebserver") IsNot Nothing Then
            If CmdLine("runwebserver") = "true"
                p.RunWebServer = True
                Me.WindowState = FormWindowState.Minimized
            End If
        End If
        
        GlobalAppProperties.AppContext.CommandLine = CmdLine
        
        ' The file is opened with p. A .lplbat file gets p as its batch parameters, and any
        ' query-type file runs at once when p.Run is set.
        str = CmdLine("file")
        If str IsNot Nothing Then OpenFile(str, p)

        Dim queryIds As List(Of Guid) = New List(Of Guid)
        For Each oKvp As KeyValuePair(Of String, String) In CmdLineArguments
            If oKvp.Key = "qid" Then
                ' Each qid is parsed with New Guid, which throws FormatException on a malformed
                ' value. A well-formed id missing from the set makes OpenQueryForm show an error
                ' and return Nothing, so RunQuery is skipped.
                queryIds.Add(new Guid(oKvp.Value))
                Dim form As frmLogReportCommand = OpenQueryForm(new Guid(oKvp.Value))
                If p.Run AndAlso form IsNot Nothing Then form.RunQuery(p)
            End If
        Next
        
        Return True

    End Function

    ''' <summary>
    ''' Takes whatever GetQueryClone returns from the current set. Nothing leads to the "cannot
    ''' find" error in the overload below.
    ''' </summary>
    Public Function OpenQueryForm(QueryId As Guid) As frmLogReportCommand
        Dim q As LplQuries = m_QueriesSet.GetQueryClone(QueryId)
        Return OpenQueryForm(q)
    End Function
    
    ''' <summary>
    ''' Reuses an open MDI child whose query GUID matches; otherwise it builds a new form. A form
    ''' not yet visible is added as a tabbed document before it is shown. Every call then focuses
    ''' the form and passes its GUID and title to AddToMRU.
    ''' </summary>
    Public Function OpenQueryForm(q As LplQuries) As frmLogReportCommand
        
        If(q Is Nothing)
            GlobalAppProperties.MessageBoxes.ShowError("Cannot find the query in the database", "")
            Return Nothing
        End If
        
        Dim QueryName As String = q.sfld_QueryName

        Dim form As frmLogReportCommand = Nothing
        For Each c As Form In GlobalAppProperties.AppForms?.AppMainForm?.MdiChildren
            If TypeOf c Is frmLogReportCommand Then
                
                Dim lc As frmLogReportCommand = CType(c, frmLogReportCommand)
                ' Children with no Query yet cannot be compared, so they are passed over and not
                ' treated as a match.
                If lc.Query is Nothing Then Continue For
                
                If q.fld_QueryGUID = lc.Query.fld_QueryGUID Then
                    form = CType(c, frmLogReportCommand)
                    Exit For
                End If
            End If
        Next

        ' A new form takes its saved grid layout from the query metadata, when there is one. The
        ' ribbon also switches to the form's query page.
        If form Is Nothing Then
            form = New frmLogReportCommand
            form.Text = q.sfld_QueryName
            form.Query = q
            form.MdiParent = Me
            form.grdReport.GridLayout = q.MetaData?.GridLayout
            Ribbon.SelectedPage = form.pageQuery
        End If
        
        ' A form that is already visible only gets focus, so a reused form never gets a second
        ' tab.
        If Not form.Visible Then
            
            Try
                GlobalProperties.AppForms.StatusBarText = "Loading '" & form.Text & "'..."
                form.MdiParent = Me

                Dim doc As DevExpress.XtraBars.Docking2010.Views.Tabbed.Document = CType(TabbedView1.AddDocument(form), DevExpress.XtraBars.Docking2010.Views.Tabbed.Document)
                doc.Image = GlobalAppProperties.GlobalImages.GetImage16x16("EditDataSource")
                ' The same appearance is given to the normal and the active header, so the tab
                ' keeps its look whether it is selected or not.
                If Not q.MetaData.TabAppearance Is Nothing
                    doc.Appearance.Header.Assign(q.MetaData.TabAppearance)
                    doc.Appearance.HeaderActive.Assign(q.MetaData.TabAppearance)
                End If
                
                form.Show()
            Finally
            End Try
            
        End If
        form.Focus()
        AddToMRU(q.fld_QueryGUID, form.Text)
        Return form
    End Function
    
    Public Sub AddToMRU(QueryId As Guid, Name As String)
    End Sub
    
#End Region

#Region "Open Files"

    ''' <summary>
    ''' A multi-select dialog with the first filter preselected. Cancel returns Nothing. Each file
    ''' is opened with no run parameters, so nothing from this dialog runs on its own.
    ''' </summary>
    Public Sub OpenFile()
        
        Dim files As String() = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowOpenFiles("Log Parser Lizard Query File (*.lplquery)|*.lplquery|Log Parser SQL File (*.sql)|*.sql|Log Parser Lizard batch file (*.lplbat)|*.lplbat|LPL Data Source Query(*.lpldsqry)|*.lpldsqry|W3C Log File (*.log)|*.log|Tab Separated File (*.tsv)|*.tsv|Comma Separated File (*.csv)|*.csv|XML File (*.xml)|*.xml|Windows Event Log file (*.evt)|*.evt|Windows Event Log file (*.evtx)|*.evtx|Text File (*.txt)|*.txt|All files (*.*)|*.*", 0, Nothing)
        If files Is Nothing Then Return
        
        For Each file As String In files
            OpenFile(file, Nothing)
        Next

    End Sub

    ''' <summary>
    ''' Picks a form by extension, with every comparison lower-cased. A .lplbat file is loaded as a
    ''' batch, .dt.xml and .ds.xml files are shown as data, and .lpldsqry files are handed to
    ''' OpenLplDataSourceQuery. A .lplquery file becomes a query, and any other file is wrapped in a
    ''' generated query. Returns the form that was opened.
    ''' </summary>
    Public Function OpenFile(fname As String, runprops As RunQueryParameters) As Form

        Dim FileName As String = ""
        Dim q As New LplQuries(Nothing)
        
        Select Case Path.GetExtension(fname).ToLower
            Case ".lplbat"
                ' The run parameters are set before LoadBatchFile so the batch sees them. runprops
                ' may be Nothing when called from the dialog.
                GlobalAppProperties.AppForms.OpenForm(GlobalAppProperties.AppForms.frmAllQueries, True)
                
                frmAllQueries.RunBatchParameters = runprops
                GlobalAppProperties.AppForms.frmAllQueries.LoadBatchFile(fname)
                Return GlobalAppProperties.AppForms.frmAllQueries
            
            Case Else
                ' Checked on the whole name, because Path.GetExtension returns ".xml" for
                ' "x.dt.xml".
                If fname.ToLower.EndsWith(".dt.xml") Then
                    Dim dt As DataTable = New DataTable
                    dt.ReadXml(fname)
                    Dim view As frmDataView = New frmDataView
                    view.DataSource = dt
                    view.Text = Path.GetFileName(fname)
                    ' Removing 7 characters strips ".dt.xml" from the title, so "sales.dt.xml"
                    ' shows as "sales". DataBind runs only after the form is opened.
                    view.Text = view.Text.Remove(view.Text.Length - 7)
                    GlobalAppProperties.AppForms.OpenForm(view, True)
                    view.DataBind()
                    Return view
                    
                ElseIf fname.ToLower.EndsWith(".ds.xml") Then
                    Dim ds As DataSet = New DataSet
                    ds.ReadXml(fname)
                    Dim view As frmDataView = New frmDataView
                    view.DataSource = ds
                    view.Text = Path.GetFileName(fname)
                    ' Same trimming for ".ds.xml". Here the whole DataSet, not one table, becomes
                    ' the data source.
                    view.Text = view.Text.Remove(view.Text.Length - 7)
                    GlobalAppProperties.AppForms.OpenForm(view, True)
                    view.DataBind()
                    Return view
                    
                ElseIf Path.GetExtension(fname).ToLower = ".lpldsqry"
                    Return OpenLplDataSourceQuery(fname)
                    
                Else
                    ' A .lplquery file is first read as a dsQueries dataset, and only its first
                    ' Queries row is copied, field by field. If that table has no rows, the file
                    ' is read again as a serialized LplQuries through FromXml. In both cases the
                    ' query name comes from the file name.
                    If Path.GetExtension(fname).ToLower = ".lplquery" Then
                        Dim ds As New dsQueries
                        ds.ReadXml(fname)
                        
                        If ds.Queries.Rows.Count > 0 Then
                            q.AddNew()
                            Dim r As dsQueries.QueriesRow = ds.Queries.Rows(0)
                                                       
                            ' Blank GUID strings keep the opened query from being tied to a stored
                            ' query or group.
                            q.sfld_QueryGUID = ""
                            q.sfld_QueryGroupGUID = ""
                            q.fld_QueryType = r.QueryType
                            q.fld_QueryName = Path.GetFileNameWithoutExtension(fname)
                            q.fld_Query = r.Query
                            q.fld_Flags = r.Flags
                            q.fld_ChartType = r.ChartType
                            q.fld_Options = r.Options
                            ' Kept in their own Try, so a row where reading these fields throws
                            ' only logs a warning. The query still opens without them.
                            Try
                                q.fld_OutputFormat = r.OutputFormat
                                q.fld_OutputProperties = r.OutputProperties
                            Catch ex As Exception
                                GlobalAppProperties.ExceptionHandler.HandleWarningException(ex)
                            End Try
                        Else
                            
                            Dim t As LplQuries = New LplQuries(Nothing)
                            t.FromXml(System.IO.File.ReadAllText(fname))
                            q.AddNew()
                            q.CopyRowValues(t.DataRow)
                            q.fld_QueryName = Path.GetFileNameWithoutExtension(fname)
                        
                        End If
                        
                        ' Only .lplquery files record FileName on the form. Every other type opens
                        ' as a new query with an empty FileName.
                        FileName = fname
                    Else
                        q.AddNew()
                        
                        Dim queryText As String
                        ' For .sql files the text is the query, and the type is the last one used
                        ' from app state, or 1 if none is stored.
                        If Path.GetExtension(fname).ToLower = ".sql" Then
                            queryText = File.ReadAllText(fname)
                            q.fld_QueryType = GlobalAppProperties.AppStateService.GetValue(Of Integer)("LastQueryTypeUsed", 1)
                        Else
                            ' Other files get a generated TOP 100 query over the quoted path, with
                            ' the input type chosen by extension; unknown extensions fall back to
                            ' TextLineEx. For example, "C:\l\a.log" gives SELECT TOP 100 * FROM
                            ' 'C:\l\a.log' with W3CLogEx.
                            queryText = "SELECT TOP 100 * FROM '" & fname & "'"
                            Select Case Path.GetExtension(fname).ToLower
                                Case ".log"
                                    q.fld_QueryType = DataFactory.InputTypes.W3CLogEx
                                Case ".tsv"
                                    q.fld_QueryType = DataFactory.InputTypes.TextLineEx
                                Case ".csv"
                                    q.fld_QueryType = DataFactory.InputTypes.TextLineEx
                                Case ".evt"
                                    q.fld_QueryType = DataFactory.InputTypes.WindowsEventLogEx
                                Case ".evtx"
                                    q.fld_QueryType = DataFactory.InputTypes.WindowsEventLogEx
                                Case ".xml"
                                    q.fld_QueryType = DataFactory.InputTypes.XMLI
                                Case Else
                                    q.fld_QueryType = DataFactory.InputTypes.TextLineEx
                            End Select
                        End If
                        
                        q.sfld_QueryGroupGUID = ""
                        q.fld_QueryName = Path.GetFileNameWithoutExtension(fname)
                        q.fld_Query = queryText
                        ' DisplayGrid is set so a generated or .sql query shows its results in the
                        ' grid.
                        q.SetFlag(LplQuries.QueryFlags.DisplayGrid)
                    End If
                    Dim frm As frmLogReportCommand
                    frm = New frmLogReportCommand
                    frm.FileName = FileName
                    frm.Text = q.fld_QueryName
                    frm.Query = q

                    ' The form is opened before any run starts. With runprops Nothing, or Run
                    ' False, the query is only shown.
                    GlobalAppProperties.AppForms.OpenForm(frm, True)

                    If runprops IsNot Nothing Then If runprops.Run Then frm.RunQuery(runprops)

                    Return frm
                End If
        End Select
    End Function

#End Region

#Region "QuerySet Management"

    ''' <summary>
    ''' Replaces m_QueriesSet with the set from the chosen file and reloads it with Guid.Empty.
    ''' Cancel leaves the current set in place.
    ''' </summary>
    Public Sub OpenQuerySet()
        Dim file As String = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowOpenFile("Log Parser Lizard Query Set XML (*.xml)|*.xml|Log Parser Studio export (*.xml)|*.xml|Log Parser Lizard Query Set (*.lplset)|*.lplset|All files (*.*)|*.*", 0, Nothing)
        If file Is Nothing Then Return
        m_QueriesSet = New QueriesSet(file)
        LoadQueries(Guid.Empty)
    End Sub
    
    Private Sub SaveQuerySetAs()
        
        ' Keeps the part after the last backslash, then cuts at the last "." when there is one,
        ' e.g. "C:\q\my.set.xml" suggests "my.set".
        Dim strFileName As String = m_QueriesSet.FileName.Substring(m_QueriesSet.FileName.LastIndexOf("\") + 1)
        If strFileName.LastIndexOf(".") >= 0 Then strFileName = strFileName.Substring(0, strFileName.LastIndexOf("."))
        ' The trimmed name is offered as the default. Cancel returns Nothing and nothing is saved.
        Dim newFileName As String = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowSaveFile(strFileName, "Log Parser Lizard Query Set XML (*.xml)|*.xml|Log Parser Lizard Query Set (*.lplset)|*.lplset|All files (*.*)|*.*", Nothing, 0)
        If newFileName Is Nothing Then Return
        
        GlobalProperties.AppForms.StatusBarText = "Saving file..."
        m_QueriesSet.SaveSetAs(newFileName)
        
    End Sub
    
#End Region

#Region "DataSource Types"
    
    ''' <summary>
    ''' Rebuilds the gallery from scratch as a 4-column, 6-row grid with single-choice items. Groups
    ''' appear in this order: favorites, then categories in the order their first member turns up in
    ''' the enum, then legacy. Format items carry the enum number as text in Tag and Value;
    ''' favorites carry a "fromfile:\\" path in Tag.
    ''' </summary>
    Public Shared Sub LoadDataSourceTypes(gal As Gallery.BaseGallery, bHideLegacy As Boolean, bHideLplFormats As Boolean, bIncludeFavorites As Boolean)
        gal.Groups.Clear()
        gal.ColumnCount = 4
        gal.FixedImageSize = False
        gal.ShowItemText = True
        gal.ImageSize = New Size(32, 32)
        gal.RowCount = 6
        gal.ItemCheckMode = DevExpress.XtraBars.Ribbon.Gallery.ItemCheckMode.SingleRadio
        gal.DrawImageBackground = False
        gal.ItemImageLocation = DevExpress.Utils.Locations.Top
        gal.ScrollMode = Gallery.GalleryScrollMode.ItemByItem
        
        ' Holds captions in the same order as gal.Groups, so a caption's index here is also its
        ' group's index. This is why the favorites caption is added too, and why the legacy group
        ' is only appended after the loop.
        Dim addedGroups As List(Of String) = new List(Of String)
        
        Dim grpLegacy As New GalleryItemGroup
        grpLegacy.Caption = "Legacy Input Formats (deprecated or replaced by other input formats - avoid using these in new queries)"
        
        Dim hasLp As Boolean = DataFactory.CheckForLogParserInstallation
    
        If bIncludeFavorites Then
            Try
                Dim FavoriteGroup As GalleryItemGroup = New GalleryItemGroup()
                FavoriteGroup.Caption = "Favorite Input Formats (lplquery files saved in the LPL data folder Favorites)"
                
                ' Searches the Favorites folder and its subfolders. A missing folder throws, which
                ' is reported as a debug exception, and then no favorites group is added. The
                ' group is added only when at least one file is found.
                Dim favs = Directory.GetFiles(path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Favorites\"), "*.lplquery", SearchOption.AllDirectories)
                If favs.Length > 0
                                        
                    gal.Groups.Add(FavoriteGroup)
                    
                    For Each fav As String In favs
                        Dim dt As GalleryItem = New GalleryItem
                        dt.Caption = Path.GetFileNameWithoutExtension(fav)
                        ' The "fromfile:\\" prefix marks a favorite by its file path, which sets
                        ' it apart from the numeric tags of the built-in formats.
                        dt.Tag = "fromfile:\\" & fav
                        dt.Image = ImgListQueryTypes.Images(18)
                        dt.Value = Path.GetFileName(fav)
                        FavoriteGroup.Items.Add(dt)
                    Next
                    
                    addedGroups.Add(FavoriteGroup.Caption)
                    
                End If
            Catch e As Exception
                GlobalAppProperties.ExceptionHandler.HandleDebugException("Error loading favorite queries", e)
            End Try
        
        End If
                
        For Each ut As Integer In [Enum].GetValues(GetType(DataFactory.InputTypes))
            Dim dsType As DataFactory.InputTypes = CType(ut, DataFactory.InputTypes)
            
            ' bHideLplFormats skips every type for which IsMsLogParserFormat is True; bHideLegacy
            ' skips legacy types.
            If bHideLplFormats AndAlso DataFactory.IsMsLogParserFormat(dsType) Then
                Continue For
            End If

            If bHideLegacy AndAlso DataFactory.IsLegacyInputFormat(dsType) Then
                Continue For
            End If

            ' Types not named in the Select keep this database category and image 4.
            Dim categoryName As String = "Get Data from a Database, from the Cloud and other Data Sources"
            Dim intImgIndex As Integer = 4
            Select Case dsType
                Case DataFactory.InputTypes.IISW3C, DataFactory.InputTypes.W3CI, DataFactory.InputTypes.IISI, DataFactory.InputTypes.BINI, DataFactory.InputTypes.HTTPERRI, DataFactory.InputTypes.IISODBCI, DataFactory.InputTypes.URLSCANI, DataFactory.InputTypes.W3CLogEx
                    categoryName = "W3C and IIS (Web Server) Logs Input Formats"
                    intImgIndex = 0
                Case DataFactory.InputTypes.ADSI, DataFactory.InputTypes.FS, DataFactory.InputTypes.REGI, DataFactory.InputTypes.MediaFiles
                    categoryName = "System and Folder Information"
                    intImgIndex = 1
                Case DataFactory.InputTypes.EVT, DataFactory.InputTypes.WindowsEventLogEx, DataFactory.InputTypes.EvtxECmd
                    categoryName = "Windows Event Logs"
                    intImgIndex = 1
                Case DataFactory.InputTypes.TEXTLINEI, DataFactory.InputTypes.TEXTWORDI, DataFactory.InputTypes.TextLineEx
                    categoryName = "Generic Text File Input Formats"
                    intImgIndex = 2
                Case DataFactory.InputTypes.CSVI, DataFactory.InputTypes.TSVI, DataFactory.InputTypes.NCSAI, DataFactory.InputTypes.XMLI, DataFactory.InputTypes.DelimiterSeparatedValues
                    categoryName = "Structured Text File Input Formats"
                    intImgIndex = 2
                Case DataFactory.InputTypes.REGEX, DataFactory.InputTypes.LOG4NET, DataFactory.InputTypes.TEXTFILEREGEX, DataFactory.InputTypes.RegularExpressionEnhanced, DataFactory.InputTypes.log4jXML, DataFactory.InputTypes.JSonLog, DataFactory.InputTypes.GrokParser
                    categoryName = "Structured Text File Input Formats"
                    intImgIndex = 5
                Case DataFactory.InputTypes.ETWI, DataFactory.InputTypes.NETMON, DataFactory.InputTypes.COMPLUGIN, DataFactory.InputTypes.UltimateDatesTable, DataFactory.InputTypes.HtmlTableReader, DataFactory.InputTypes.ExcelFileReader, DataFactory.InputTypes.CustomDotNetPlugin, DataFactory.InputTypes.COMPLUGIN2, DataFactory.InputTypes.UltimateNumbersTable
                    categoryName = "Special-purpose Input Formats"
                    intImgIndex = 3
                Case DataFactory.InputTypes.TSQL, DataFactory.InputTypes.OLEDB, DataFactory.InputTypes.MySQL, DataFactory.InputTypes.SQLite, DataFactory.InputTypes.MicrosoftSqlServerCompact
                    categoryName = "Relational Databases (RDBMS)"
                    intImgIndex = 4
            End Select

            Dim grp As GalleryItemGroup
            ' Legacy types go to the legacy group whatever their category.
            If DataFactory.IsLegacyInputFormat(dsType) Then
                grp = grpLegacy
            Else
                If addedGroups.IndexOf(categoryName) < 0 Then
                                    
                    grp = New GalleryItemGroup
                    grp.Caption = categoryName
                    gal.Groups.Add(grp)
                                    
                    addedGroups.Add(categoryName)
                                    
                Else
                    grp = gal.Groups(addedGroups.IndexOf(categoryName))
                End If
            End If
            
            Dim dt As New GalleryItem
            ' The enum description is word-wrapped to a width of 20 so captions fit under the
            ' 32x32 images.
            dt.Caption = StringHelpers.WordWrap(EnumDescriptionAttribute.GetEnumDescription(dsType), 20)
            ' "d" gives the decimal value, so a member worth 7 is stored as "7" in both Tag and
            ' Value.
            dt.Tag = dsType.ToString("d")

            ' These per-type images take precedence over the category image; Case Else falls back
            ' to it.
            Select Case dsType

                Case DataFactory.InputTypes.ADSI
                    dt.Image = ImgListQueryTypes.Images(8)
                Case DataFactory.InputTypes.FS, DataFactory.InputTypes.MediaFiles
                    dt.Image = ImgListQueryTypes.Images(9)
                Case DataFactory.InputTypes.REGI
                    dt.Image = ImgListQueryTypes.Images(10)
                Case DataFactory.InputTypes.UltimateDatesTable
                    dt.Image = ImgListQueryTypes.Images(11)
                Case DataFactory.InputTypes.UltimateNumbersTable
                    dt.Image = ImgListQueryTypes.Images(21)
                Case DataFactory.InputTypes.ExcelFileReader
                    dt.Image = ImgListQueryTypes.Images(12)
                Case DataFactory.InputTypes.HtmlTableReader
                    dt.Image = ImgListQueryTypes.Images(13)
                Case DataFactory.InputTypes.VbDotNetDataSource
                    dt.Image = ImgListQueryTypes.Images(14)
                Case DataFactory.InputTypes.COMPLUGIN, DataFactory.InputTypes.CustomDotNetPlugin, DataFactory.InputTypes.COMPLUGIN2
                    dt.Image = ImgListQueryTypes.Images(15)
                Case DataFactory.InputTypes.CsDotNetDataSource
                    dt.Image = ImgListQueryTypes.Images(16)
                Case DataFactory.InputTypes.PowerShellScript
                    dt.Image = ImgListQueryTypes.Images(17)

                Case DataFactory.InputTypes.WindowsEventLogEx
                    dt.Image = ImgListQueryTypes.Images(1)
                Case DataFactory.InputTypes.W3CLogEx
                    dt.Image = ImgListQueryTypes.Images(0)
                Case DataFactory.InputTypes.DelimiterSeparatedValues
                    dt.Image = ImgListQueryTypes.Images(2)

                Case Else
                    dt.Image = ImgListQueryTypes.Images(intImgIndex)

            End Select

            dt.Value = dsType.ToString("d")
            grp.Items.Add(dt)

        Next
        
        ' Added last and only when it has items, so with bHideLegacy set it never appears.
        If grpLegacy.Items.Count > 0 Then  gal.Groups.Add(grpLegacy)
    End Sub

#End Region

End Class
