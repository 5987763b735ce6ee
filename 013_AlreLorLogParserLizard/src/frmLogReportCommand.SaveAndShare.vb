' Backs the query editor form: it keeps the input and output format galleries, status labels and
' ribbon buttons in step, and saves the open query into the main form's query set. It also writes
' the query to a local file, shares results as temporary XLSX and PDF files, saves chart images
' and result tables, and builds the editor's Insert menu from constants and code snippets. Each
' selected format type is read back from the checked gallery item, whose Tag holds the enum's
' value as a decimal string. Query fields, the editor text and the visibility flags of the panes
' are copied into the query record on each save. Label refreshes call GetSelectedLogFormatType, so
' an input item must already be checked or they throw.
#Region "Imports statements"
Imports System.IO
Imports AlreLor.Logging

Imports AlreLor.RegularExpressions
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.LogParserLizard.Utilities.LogParserHelper
Imports AlreLor.WinForms

Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.Utils.Frames
Imports AlreLor.Utilities
Imports AlreLor.Extensions
Imports AlreLor.LplTextEditor.SyntaxEditor
Imports AlreLor.ApplicationBuildingBlocks
Imports AlreLor.Services.Logging
Imports AlreLor.Utilities.Extensions
Imports AlreLor.WinForms.Extensions
Imports AlreLor.ApplicationBuildingBlocks.Extensions
Imports AlreLor.LogParserLizard.DataLayer.LplQuries
Imports AlreLor.Services.UI
Imports LplInputFormats
#End Region

Partial Public Class frmLogReportCommand
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Checks every output gallery item whose Tag equals the enum's decimal string and unchecks all
    ''' others in all groups, then stores the type on Query and refreshes the labels. For example, a
    ''' type whose numeric value is 3 matches only items tagged "3".
    ''' </summary>
    Private Sub SetOutputFormatType(outformatType As DataFactory.OutputTypes)

        For Each oFileGroup As GalleryItemGroup In galLogparserOutputTypes.Gallery.Groups
            For Each oGalleryItem As GalleryItem In oFileGroup.Items
                ' The "d" format gives the plain decimal digits, the same form that Integer.Parse
                ' reads back in GetSelectedOutputFormatType.
                If oGalleryItem.Tag = outformatType.ToString("d") Then
                    oGalleryItem.Checked = True
                Else
                    oGalleryItem.Checked = False
                End If
            Next
        Next
        Query.fld_OutputFormat = outformatType

        ' Comes after the check loop because SetAllLabels reads the selection back from the
        ' galleries, not from Query.
        SetAllLabels()

    End Sub

    ''' <summary>
    ''' Derives every caption, description, hint and glyph from the checked input and output gallery
    ''' items. Gallery images are found by the same decimal-string value stored in the Tag. This
    ''' throws when no input item is checked.
    ''' </summary>
    Private Sub SetAllLabels()
        Dim oInputTypes As DataFactory.InputTypes = GetSelectedLogFormatType()
        Dim oOutputFormatType As DataFactory.OutputTypes = GetSelectedOutputFormatType()

        lblDataSourceType.Caption = EnumDescriptionAttribute.GetEnumDescription(oInputTypes)
        lblDataSourceType.Description = GetQueryParameters()
        lblDataSourceType.Hint = lblDataSourceType.Description
        ' The label takes the button's glyph as it stands before this refresh, because the button
        ' is only reassigned on the next line.
        lblDataSourceType.Glyph = btnQueryType.Glyph
        btnQueryType.Glyph = galQueryTypes.Gallery.GetItemByValue(oInputTypes.ToString("d")).Image
        btnQueryType.LargeGlyph = btnQueryType.Glyph
        btnQueryType.Description = lblDataSourceType.Caption
        btnQueryType.Hint = btnQueryType.Description

        ' The input and output property buttons both show the query-parameter text produced by
        ' GetQueryParameters.
        btnInputProperties.Description = lblDataSourceType.Description
        btnInputProperties.Hint = btnInputProperties.Description
        btnOutputProperties.Description = lblDataSourceType.Description
        btnOutputProperties.Hint = btnOutputProperties.Description

        btnQueryOutputType.Glyph = galLogparserOutputTypes.Gallery.GetItemByValue(oOutputFormatType.ToString("d")).Image
        btnQueryOutputType.Description = EnumDescriptionAttribute.GetEnumDescription(oOutputFormatType)
        btnQueryOutputType.Hint = btnQueryOutputType.Description


    End Sub

    ''' <summary>
    ''' Accepts only a loaded DataTable or DataSet and reports any other case in an error box. A
    ''' lone table is placed in a new DataSet so the column picker always receives a DataSet. On OK,
    ''' the picked columns are inserted at the caret or over the current selection.
    ''' </summary>
    Private Sub ShowListOfColumns()



        If (Results Is Nothing) Then

            Dim sMessage = "The data source is not loaded."
            Call GlobalAppProperties.MessageBoxes.ShowError(sMessage, "")
            Return
        ElseIf Not (TypeOf Results.Data Is DataTable Or TypeOf Results.Data Is DataSet) Then
            Dim sMessage = "Unsupported data source type. Columns can be listed only when a single table is loaded."
            Call GlobalAppProperties.MessageBoxes.ShowError(sMessage, "")
            Return
        End If

        Dim oDS As DataSet = Nothing
        If TypeOf Results.Data Is DataTable Then
            oDS = New DataSet
            ' frmListOfColumns takes a DataSet, so a single result table is wrapped in a fresh one
            ' here.
            DataSetHelpers.MoveTablesToDataSet(oDS, CType(Results.Data, DataTable), Nothing)
        Else
            oDS = CType(Results.Data, DataSet)
        End If


        Dim oFormToShow As New frmListOfColumns
        oFormToShow.DataSet = oDS
        If HelpersUI.ShowDialog(oFormToShow) = DialogResult.OK Then
            txtCommand.InsertOrReplaceSelectedText(oFormToShow.SelectedColumns)
        End If


    End Sub

    ''' <summary>
    ''' Returns the first checked item found while scanning groups and items in order, casting its
    ''' numeric Tag to the input enum. Integer.Parse throws on a non-numeric Tag. If nothing is
    ''' checked, the exception below reaches callers such as SetAllLabels and SaveQuery.
    ''' </summary>
    Private Function GetSelectedLogFormatType() As DataFactory.InputTypes


        For Each oFileGroup As GalleryItemGroup In galQueryTypes.Gallery.Groups
            For Each oGalleryItem As GalleryItem In oFileGroup.Items
                If oGalleryItem.Checked Then
                    Return CType(Integer.Parse(oGalleryItem.Tag), DataFactory.InputTypes)
                End If
            Next
        Next


        Throw New Exception("The input log format is not selected.")

    End Function

    ''' <summary>
    ''' Same scan as the input version, but an unchecked gallery yields None instead of an
    ''' exception, so callers tolerate a missing output choice.
    ''' </summary>
    Private Function GetSelectedOutputFormatType() As DataFactory.OutputTypes


        For Each oFileGroup As GalleryItemGroup In galLogparserOutputTypes.Gallery.Groups
            For Each oGalleryItem As GalleryItem In oFileGroup.Items
                If oGalleryItem.Checked Then
                    Return CType(Integer.Parse(oGalleryItem.Tag), DataFactory.OutputTypes)
                End If
            Next
        Next

        Return DataFactory.OutputTypes.None

    End Function

    ''' <summary>
    ''' Does nothing while the preference flag is off. The bottom-docked note panel is created on
    ''' first use and reused after that. An empty description hides it and any other text shows it.
    ''' </summary>
    Public Sub ShowDescription(description As String)
        If Not MyAppSettings.CheckPreferencesFlags(MyAppSettings.PreferencesEnum.ShowQueryDescriptionAtTheBottom) Then Return
        If m_pnlDescription Is Nothing Then
            m_pnlDescription = New NotePanel8_1
            m_pnlDescription.Dock = DockStyle.Bottom
            m_pnlDescription.MaxRows = 10
            m_pnlDescription.Height = 200
            Me.Controls.Add(m_pnlDescription)
        End If
        ' In VB a Nothing string equals "", so a Nothing description also hides the panel.
        If description = "" Then
            If m_pnlDescription.Visible Then m_pnlDescription.Visible = False
        Else

            If Not m_pnlDescription.Visible Then m_pnlDescription.Visible = True
            m_pnlDescription.Text = description & vbNewLine & vbNewLine

        End If

    End Sub

#Region "Save, Share"

#Region "Save Query"
    ''' <summary>
    ''' Has two paths. With no dialog, the query is saved under its current name and group. With the
    ''' dialog, the name, description, group, tab appearance and SQL option come from frmSaveQuery.
    ''' Both paths copy the editor text, input type, modification stamp and pane flags into Query,
    ''' then call QueriesSet.SaveQuery, which returns the stored GUID. A changed GUID, name or group
    ''' refreshes the query list, window title and grid caption.
    ''' </summary>
    Public Sub SaveQuery(SaveAs As Boolean, bShowDialogBox As Boolean)

        ' The null-conditional chain yields Nothing when the main form or its query set is absent,
        ' so the query set is loaded first. The load itself is skipped if either form reference is
        ' Nothing.
        If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet Is Nothing Then
            GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(Guid.Empty)
        End If

        If Query.QuerySet Is Nothing Then
            ' The query is bound to the main form's set, so the save below goes into that
            ' collection.
            Query.QuerySet = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet
        End If

        If Not bShowDialogBox Then
            GlobalProperties.AppForms.StatusBarText = "Saving query..."

            With Query
                ' The old name and group are captured before any field changes, so the check after
                ' saving can detect a rename or a move to another group.
                Dim sOldName = .fld_QueryName
                Dim gOldGroupId = .fld_QueryGroupGUID
                .fld_Query = txtCommand.Text.Trim
                .sfld_Options = Query.sfld_Options
                .fld_QueryType = GetSelectedLogFormatType()
                .fld_ChartType = ChartTypes.None
                .sfld_OutputFormat = Query.sfld_OutputFormat
                .sfld_OutputProperties = Query.sfld_OutputProperties
                .MetaData.AdvancedProperties.LastModificationTime = DateTime.Now
                .MetaData.AdvancedProperties.LastModificationBy = Environment.UserName
                .MetaData.GridLayout = grdReport?.GridLayout
                .SaveMetaData()
                ' Flags are rebuilt from zero on each save, so a pane hidden since the last save
                ' loses its bit. For example, with the grid and chart shown and the query text
                ' hidden, the value is ShowGrid Or ShowChart Or HideQueryText.
                .fld_Flags = 0
                If IsGridVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowGrid
                If IsChartVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowChart
                If IsDashboardVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowDashboard
                If Not IsQueryVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.HideQueryText

                ' The third argument is False on this path; only the dialog path passes the SQL
                ' checkbox state.
                Dim oNewGuid = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.SaveQuery(Query, SaveAs, False)
                ' Or evaluates all three comparisons, and any single difference triggers the
                ' refresh. The title is built as "Name - GroupName".
                If oNewGuid.Value <> Query.fld_QueryGUID Or sOldName <> .fld_QueryName Or gOldGroupId <> .fld_QueryGroupGUID Then
                    GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(.fld_QueryGroupGUID)
                    Query.fld_QueryGUID = oNewGuid
                    Me.Text = .fld_QueryName.Trim & " - " & GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.GetGroupName(.fld_QueryGroupGUID)
                    grdReport.Caption = Query.fld_QueryName.Trim
                    IsDirty = False
                End If
                ShowDescription(.sfld_Description)
                GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(.fld_QueryGroupGUID)
            End With

            GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.SaveQuery(Query, False, False)


        Else

            ' The dialog is prefilled from the query. Its caption becomes "New Query" when there
            ' is no query set or the group GUID is empty.
            Dim frmQuery As New frmSaveQuery
            frmQuery.txtQueyId.Text = Query.sfld_QueryGUID
            frmQuery.Owner = Me
            frmQuery.SelectedGroupId = Query.fld_QueryGroupGUID
            frmQuery.QueryTitle = Query.fld_QueryName
            frmQuery.txtDescription.Text = Query.fld_Description.Trim
            frmQuery.AsNew = SaveAs
            frmQuery.TabAppearance = Query.MetaData.TabAppearance
            If Query.QuerySet Is Nothing OrElse Query.fld_QueryGroupGUID.Equals(Guid.Empty) Then
                frmQuery.Text = "New Query"
            End If


            ' Cancelling returns before any field is written, so Query, IsDirty and IsNewQuery
            ' keep their values.
            If HelpersUI.ShowDialog(frmQuery) <> DialogResult.OK Then Return
            GlobalProperties.AppForms.StatusBarText = "Saving query..."

            With Query
                Dim sOldName = .fld_QueryName
                Dim gOldGroupId = .fld_QueryGroupGUID
                .fld_Query = txtCommand.Text.Trim
                ' Unlike the silent path, this path takes name, description, group and tab
                ' appearance from the dialog and does not capture the grid layout.
                .fld_QueryName = frmQuery.QueryTitle
                .fld_Description = frmQuery.txtDescription.Text.Trim
                .fld_QueryGroupGUID = frmQuery.SelectedGroupId
                .sfld_Options = Query.sfld_Options
                .fld_QueryType = GetSelectedLogFormatType()
                .fld_ChartType = ChartTypes.None
                .sfld_OutputFormat = Query.sfld_OutputFormat
                .sfld_OutputProperties = Query.sfld_OutputProperties
                .MetaData.AdvancedProperties.LastModificationTime = DateTime.Now
                .MetaData.AdvancedProperties.LastModificationBy = Environment.UserName
                .MetaData.TabAppearance = frmQuery.TabAppearance
                .SaveMetaData()

                .fld_Flags = 0
                If IsGridVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowGrid
                If IsChartVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowChart
                If IsDashboardVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowDashboard
                If Not IsQueryVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.HideQueryText
                Dim oNewGuid = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.SaveQuery(Query, SaveAs, frmQuery.chkSaveToSQL.Checked)
                If oNewGuid.Value <> Query.fld_QueryGUID Or sOldName <> .fld_QueryName Or gOldGroupId <> .fld_QueryGroupGUID Then
                    GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(.fld_QueryGroupGUID)
                    Query.fld_QueryGUID = oNewGuid
                    Me.Text = .fld_QueryName.Trim & " - " & GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.GetGroupName(.fld_QueryGroupGUID)
                    grdReport.Caption = Query.fld_QueryName.Trim
                    IsDirty = False
                End If
                ShowDescription(.sfld_Description)
                GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(.fld_QueryGroupGUID)
            End With

        End If

        ' Reached only after either save path has run, so the form is clean and the query no
        ' longer counts as new.
        IsDirty = False
        If Query IsNot Nothing Then Query.IsNewQuery = False


    End Sub

#End Region

#Region "Share"
    ''' <summary>
    ''' Builds XLSX and PDF paths in the temp folder from the query name, after ReplaceAll is
    ''' applied with the invalid file-name characters and a space. Each path is paired with a
    ''' delegate that the wizard calls to write that file. The Finally block deletes whichever of
    ''' these files exist, even when the wizard throws.
    ''' </summary>
    Private Sub OpenShareDialogBox()


        Dim sFileName = Query.sfld_QueryName.Trim.ReplaceAll(Path.GetInvalidFileNameChars, " ")
        Dim lFilesToShare As New Generic.List(Of frmFileSharingWizard.FileExportDelegate)
        Try
            Dim sFileNameXLSX = Path.Combine(Path.GetTempPath, sFileName & ".xlsx")
            Dim sFileNamePDF = Path.Combine(Path.GetTempPath, sFileName & ".pdf")

            ' The spreadsheet comes from the grid's own Save, and the PDF comes from
            ' ExportResultsView.
            lFilesToShare.Add(New frmFileSharingWizard.FileExportDelegate() With {.FilePath = sFileNameXLSX, .ExportDelegate = Sub(sFilePath As String) grdReport.Save(sFilePath, True)})
            lFilesToShare.Add(New frmFileSharingWizard.FileExportDelegate() With {.FilePath = sFileNamePDF, .ExportDelegate = Sub(sFilePath As String) ExportResultsView(sFilePath, False)})

            CommonUiDialogs.ShowFileSharingWizard(lFilesToShare, False)


        Finally
            ' Only files that were actually written are deleted, since the wizard may not have
            ' produced both.
            For Each oItem In lFilesToShare
                If File.Exists(oItem.FilePath) Then
                    File.Delete(oItem.FilePath)
                End If
            Next
        End Try


    End Sub
#End Region


#Region "Save Query to the local file"


    ''' <summary>
    ''' Names an unnamed query "New Query" and refreshes the command text. The stored FileName is
    ''' reused unless it is blank or a new name is forced. A .lplquery target gets an XML copy of
    ''' the query; any other extension gets the raw editor text. Afterwards the save is reported and
    ''' input format types are reloaded on the main form.
    ''' </summary>
    Private Sub SaveQueryToFile(bAlwaysAskForFileName As Boolean)

        Try

            If Query.sfld_QueryName = "" Then
                Query.sfld_QueryName = "New Query"
                SetCommandText()
            End If

            Dim sFileName As String = FileName
            If String.IsNullOrWhiteSpace(sFileName) OrElse bAlwaysAskForFileName Then
                sFileName = ServiceProviders.Instance.
                        GetProvider(Of ICommonDialogsService).
                        ShowSaveFile(If(String.IsNullOrEmpty(FileName), Query.sfld_QueryName, FileName), "Log Parser Lizard Query File (*.lplquery)|*.lplquery|Log Parser Query File (*.sql)|*.sql|Text File (*.txt)|*.txt|All files (*.*)|*.*", Nothing, 0)
            End If
            ' A cancelled dialog returns Nothing. The Finally block still clears IsNewQuery, but
            ' IsDirty keeps its value because the reset at the end is skipped.
            If sFileName Is Nothing Then Return

            GlobalProperties.AppForms.StatusBarText = "Saving file..."
            ' The extension test ignores case, so "report.LPLQUERY" is also written as XML.
            If Not sFileName.EndsWith(".lplquery", StringComparison.OrdinalIgnoreCase) Then
                File.WriteAllText(sFileName, txtCommand.Text)
            Else

                ' A separate single-row LplQuries copy lets the GUID and input format be blanked
                ' in the file without altering the open Query.
                Dim oQuery As New LplQuries(Nothing)
                With oQuery
                    .AddNew()
                    .CopyRowValues(Query)
                    .sfld_QueryGUID = ""
                    .sfld_Query = txtCommand.Text
                    .MetaData.AdvancedProperties.LastModificationTime = DateTime.Now
                    .MetaData.AdvancedProperties.LastModificationBy = Environment.UserName
                    .sfld_InputFormat = ""
                    .SaveMetaData()

                    .fld_Flags = 0
                    If IsGridVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowGrid
                    If IsChartVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowChart
                    If IsDashboardVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.ShowDashboard
                    If Not IsQueryVisible Then .fld_Flags = .fld_Flags Or QueryFlagsEnum.HideQueryText

                    ' The XML is written without a schema, so the file holds only the row values.
                    File.WriteAllText(sFileName, .ToXml(XmlWriteMode.IgnoreSchema))
                End With
                If FileName <> "" Then IsDirty = False
            End If
            ServiceProviders.Instance.GetProvider(Of IReportFileSaved)().ReportFileSaved(sFileName)
            GlobalAppProperties.AppForms.AppMainForm.LoadInputFormatTypes()
        Finally
            ' Runs even when writing throws, whereas IsDirty is reset only on normal completion.
            If Query IsNot Nothing Then Query.IsNewQuery = False
        End Try

        IsDirty = False

    End Sub

#End Region

#Region "Save the Chart Image"

    ''' <summary>
    ''' Returns at once when there are no results. Without a given name, a save dialog opens in My
    ''' Pictures with the query name or form caption as the default. When the trial has expired, it
    ''' returns silently after a name is chosen. The format follows the extension, ignoring case.
    ''' </summary>
    Private Sub SaveChartImage(Optional fname As String = "")

        If Results Is Nothing Then Return

        If fname = "" Then

            Dim sFilenName = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowSaveFile(If(Query Is Nothing, Text, Query.sfld_QueryName).ReplaceAll(Path.GetInvalidFileNameChars, " "), "JPEG pictures (*.jpg)|*.jpg|WMF vector image (*.wmf)|*.wmf|EMF vector image (*.emf)|*.emf", My.Computer.FileSystem.SpecialDirectories.MyPictures, 0)
            If sFilenName Is Nothing Then Return
            fname = sFilenName

        End If

        If MyAppSettings.IsTrialExpired Then Return
        GlobalProperties.AppForms.StatusBarText = "Saving file..."

        If fname.ToLower.EndsWith(".wmf") Then
            chrtResultsChart.ExportToImage(fname, Imaging.ImageFormat.Wmf)
        ElseIf fname.ToLower.EndsWith(".emf") Then
            chrtResultsChart.ExportToImage(fname, Imaging.ImageFormat.Emf)
        Else
            ' Any extension other than .wmf or .emf falls here, so "chart.png" would receive JPEG
            ' data.
            chrtResultsChart.ExportToImage(fname, Imaging.ImageFormat.Jpeg)
        End If

        HelpersUI.ReportFileSaved(fname)

    End Sub

#End Region

#Region "Save Report Results to the local text file"


    ''' <summary>
    ''' Writes the results in the format chosen by extension, testing .ds.xml, then .dt.xml, then
    ''' .csv, with TSV for everything else. The schema flag is cleared only for dialog-chosen names
    ''' lacking ".schema.", so a name passed in writes XML with schema. For example,
    ''' "r.schema.ds.xml" includes the schema and "r.ds.xml" omits it.
    ''' </summary>
    Private Sub SaveResultsToFile(Optional fname As String = "")

        If Results Is Nothing Then Return
        Dim bWriteSchema As Boolean = True
        If fname = "" Then
            Dim sFilenName = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowSaveFile((If(Query Is Nothing, Text, Query.sfld_QueryName)).ReplaceAll(Path.GetInvalidFileNameChars, " "), "Tab Separated Values file (TSV) (*.tsv)|*.tsv|Comma Separated Values file (CSV) (*.csv)|*.csv|Microsoft .NET DataTable with schema (*.schema.dt.xml)|*.dt.xml|Microsoft .NET DataTable without schema (*.dt.xml)|*.dt.xml|Microsoft .NET DataSet with schema (*.schema.ds.xml)|*.ds.xml|Microsoft .NET DataSet without schema (*.ds.xml)|*.ds.xml", Nothing, 0)
            If sFilenName Is Nothing Then Return
            If sFilenName.IndexOf(".schema.", StringComparison.OrdinalIgnoreCase) < 0 Then bWriteSchema = False
            fname = sFilenName

        End If


        If MyAppSettings.IsTrialExpired Then Return
        GlobalProperties.AppForms.StatusBarText = "Saving file..."

        ' .ds.xml is tested before .dt.xml, and the two suffixes are distinct, so each name
        ' matches only one branch.
        If fname.ToLower.EndsWith(".ds.xml") Then
            Dim oDS As DataSet = Nothing
            If TypeOf Results.Data Is DataSet Then
                oDS = CType(Results.Data, DataSet)
            Else
                Dim oDT As DataTable = CType(Results.Data, DataTable)
                ' A table already owned by a DataSet cannot be added to another, so its owner is
                ' written instead of a new wrapper.
                If oDT.DataSet Is Nothing Then
                    If oDS Is Nothing Then oDS = New DataSet
                    oDS.Tables.Add(oDT)
                Else
                    oDS = oDT.DataSet
                End If
            End If
            oDS.WriteXml(fname, IIf(bWriteSchema, XmlWriteMode.WriteSchema, XmlWriteMode.IgnoreSchema))
        ElseIf fname.ToLower.EndsWith(".dt.xml") Then
            ' A DataSet's results (as SQLite gives) are written from their first table, as the csv is.
            Dim oDT As DataTable = If(TypeOf Results.Data Is DataSet, CType(Results.Data, DataSet).Tables(0), CType(Results.Data, DataTable))
            oDT.WriteXml(fname, IIf(bWriteSchema, XmlWriteMode.WriteSchema, XmlWriteMode.IgnoreSchema))
        ElseIf fname.ToLower.EndsWith(".csv") Then
            ' The CSV and TSV helpers receive the result object as is, whether it is a table or a
            ' DataSet.
            DataTableHelpers.DataTable2CSV(Results.Data, fname)
        Else
            DataTableHelpers.DataTable2TSV(Results.Data, fname)
        End If
        HelpersUI.ReportFileSaved(fname)

    End Sub
#End Region

#End Region


    ''' <summary>
    ''' Adds to the editor's Insert menu a Constants submenu with one "#Key#" button per constant,
    ''' then one submenu per snippet group. Groups and snippets are sorted by name through their
    ''' DefaultView. Every snippet is scanned once per group and matched on "_Group Id". Groups left
    ''' empty are skipped, and only the first group added starts a separator.
    ''' </summary>
    Private Sub LoadSnippets()
        Dim oSnippetsDs = LogParserConstants.Current.CodeSnippets
        Dim oGroups As DataTable = oSnippetsDs.Tables("Groups")
        Dim oSnippets As DataTable = oSnippetsDs.Tables("Code Snippets")
        ' The sort takes effect because both loops below iterate DefaultView rather than the raw
        ' rows.
        oGroups.DefaultView.Sort = "[Group Name] ASC "
        oSnippets.DefaultView.Sort = "[Name] ASC"

        With CType(txtCommand.GetMenuItem("Insert"), BarSubItem)


            'Adding Constants
            Dim moConstantsSubMenu As BarSubItem = New BarSubItem(.Manager, "Constants")
            .AddItem(moConstantsSubMenu).BeginGroup = True
            For Each oConstant As System.Data.DataRow In LogParserConstants.Current.Constants.Rows
                Dim oConstantBarBtn As New BarButtonItem(moConstantsSubMenu.Manager, "#" & oConstant.Item("Key").ToString & "#")
                AddHandler oConstantBarBtn.ItemClick, AddressOf InsertTextMenu_ItemClick
                oConstantBarBtn.Tag = "#" & oConstant.Item("Key").ToString & "#"
                oConstantBarBtn.Description = oConstant.Item("Value").ToString
                moConstantsSubMenu.AddItem(oConstantBarBtn)
            Next

            Dim bFirstGroup As Boolean = True
            For Each oGroup As DataRowView In oGroups.DefaultView
                Dim moGroupSubMenu As New BarSubItem(.Manager, oGroup("Group Name"))
                For Each oSnippet As DataRowView In oSnippets.DefaultView
                    If oSnippet("_Group Id") = oGroup("_Group Id") Then
                        Dim oTextMenu As New BarButtonItem(moGroupSubMenu.Manager, CStr(oSnippet("Name")))
                        AddHandler oTextMenu.ItemClick, AddressOf InsertTextMenu_ItemClick
                        ' A snippet whose Code is DBNull or blank inserts its Name instead. The
                        ' tag doubles as the tooltip text.
                        If IsDBNull(oSnippet("Code")) OrElse oSnippet("Code").ToString.Trim = "" Then
                            oTextMenu.Tag = oSnippet("Name")
                        Else
                            oTextMenu.Tag = oSnippet("Code")
                        End If
                        oTextMenu.Description = oTextMenu.Tag

                        moGroupSubMenu.AddItem(oTextMenu)
                    End If
                Next
                ' Submenus with no matching snippets are not added to the menu.
                If moGroupSubMenu.ItemLinks.Count > 0 Then
                    If bFirstGroup Then
                        bFirstGroup = False
                        .AddItem(moGroupSubMenu).BeginGroup = True
                    Else
                        .AddItem(moGroupSubMenu)
                    End If
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Shared click handler for constants and snippets. It inserts the item's Tag at the caret or
    ''' over the selection, and any exception goes to the application handler instead of leaving the
    ''' event.
    ''' </summary>
    Private Sub InsertTextMenu_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        Try
            txtCommand.InsertOrReplaceSelectedText(CStr(e.Item.Tag))
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

End Class
