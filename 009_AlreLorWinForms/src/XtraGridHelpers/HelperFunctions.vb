' Configures DevExpress GridView instances for browsing or editing, and picks a cell editor and
' display format for each column from its data type and a sample of its values. SetGridForEditing
' first applies the full browsing setup from SetGridForViewOnly, then overrides it to allow
' adding, removing and editing rows, and hooks the column menu to hide grouping items.
' FormatColumns registers a set of named repository editors on the grid control once, then hands
' each column to FormatColumn, which assigns one of those editors by name. The two lookup
' functions scan row handles for cells holding a given value.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Localization
Imports AlreLor.Services.UI

Namespace XtraGridHelpers
Public NotInheritable Class HelperFunctions
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Makes a grid editable by layering settings over the browsing setup. These settings are
    ''' applied after SetGridForViewOnly's EndUpdate, outside its update batch.
    ''' </summary>
    Public Shared Sub SetGridForEditing(gview As GridView)

        ' This call must come first: it sets ReadOnly True, disables add and delete and sets
        ' NewItemRowPosition None, and the lines below undo those values. Reversing the order
        ' would leave the grid read-only.
        SetGridForViewOnly(gview)
        Dim nav = gview.GridControl.EmbeddedNavigator
        With nav
            .TextLocation = NavigatorButtonsTextLocation.End
            ' The navigator shows the focused record and the record count, e.g. "3 of 20".
            .TextStringFormat = "{0} of {1}"
            .Buttons.CancelEdit.Visible = True
            .Buttons.Remove.Visible = True
            ' Paging buttons that SetGridForViewOnly shows are hidden again for editing;
            ' CancelEdit and Remove become visible.
            .Buttons.NextPage.Visible = False
            .Buttons.PrevPage.Visible = False
        End With
        With gview
            .OptionsBehavior.Editable = True
            .OptionsBehavior.ReadOnly = False
            .OptionsBehavior.AllowAddRows = DefaultBoolean.True
            .OptionsBehavior.AllowDeleteRows = DefaultBoolean.True

            ' With AllowAddRows True, the new-item row at the bottom is where users type a new
            ' record.
            .OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
            ' The cell editor opens when the mouse button is released rather than on press.
            .OptionsBehavior.EditorShowMode = EditorShowMode.MouseUp
            .OptionsView.ShowFooter = False
            .OptionsView.RowAutoHeight = True
            .OptionsFind.AlwaysVisible = False
            ' Filtering, grouping, column moving and the matching menu items, all enabled by
            ' SetGridForViewOnly, are switched off for editing grids.
            .OptionsFilter.AllowFilterEditor = False
            .OptionsCustomization.AllowQuickHideColumns = False
            .OptionsCustomization.AllowColumnMoving = False
            .OptionsCustomization.AllowFilter = False
            .OptionsCustomization.AllowGroup = False
            .OptionsMenu.ShowAutoFilterRowItem = False
            .OptionsMenu.ShowConditionalFormattingItem = False
            .OptionsMenu.ShowFooterItem = False
            .OptionsCustomization.AllowGroup = False
            .OptionsView.ShowGroupPanel = False

        End With
        ' A handler is attached on every call, so calling this method twice on one view attaches
        ' two handlers that hide the same items.
        AddHandler gview.PopupMenuShowing, Sub(sender As Object, e As PopupMenuShowingEventArgs)
                                               Try
                                                   ' TryCast yields Nothing for menus that are not
                                                   ' column header menus, and those menus are left
                                                   ' unchanged.
                                                   Dim gcm As GridViewColumnMenu = TryCast(e.Menu, GridViewColumnMenu)
                                                   If gcm Is Nothing Then
                                                       Return
                                                   End If
                                                   For Each dxItem As DevExpress.Utils.Menu.DXMenuItem In gcm.Items
                                                       ' AllowGroup is read each time the menu opens, not
                                                       ' when the handler was attached, so re-enabling
                                                       ' grouping later brings the grouping items back.
                                                       If Not gview.OptionsCustomization.AllowGroup Then
                                                           ' Menu item tags are compared with Object.Equals
                                                           ' because Tag is typed as Object and holds a boxed
                                                           ' GridStringId.
                                                           If Object.Equals(dxItem.Tag, GridStringId.MenuColumnGroupBy) OrElse Object.Equals(dxItem.Tag, GridStringId.MenuColumnColumnGrouping) Then
                                                               dxItem.Visible = False
                                                           End If
                                                       End If
                                                   Next

                                               Catch ex As Exception
                                                   ' Errors are passed to the debug handler and not
                                                   ' rethrown, so a failure while building the menu
                                                   ' does not escape the event.
                                                   ExceptionHandler.HandleDebugException(ex)
                                               End Try
                                           End Sub
    End Sub

    ''' <summary>
    ''' Applies the shared browsing configuration. BeginUpdate suspends redrawing while the many
    ''' options change, and the Finally block guarantees EndUpdate runs even if a setting throws;
    ''' without it the view could stay locked.
    ''' </summary>
    Public Shared Sub SetGridForViewOnly(gview As GridView)
        Try
            gview.BeginUpdate()

            'Format all grids the sameway
            With gview
                .OptionsFind.AllowFindPanel = True
                .OptionsFind.AlwaysVisible = False
                .OptionsFind.ClearFindOnClose = True
                .OptionsFind.HighlightFindResults = True
                .OptionsFind.ShowCloseButton = True
                ' Searching starts 700 milliseconds after the user stops typing; with
                ' FindMode.Always it runs without pressing the Find button.
                .OptionsFind.FindDelay = 700
                ' "*" makes the find panel search every column.
                .OptionsFind.FindFilterColumns = "*"
                .OptionsFind.FindMode = FindMode.Always
                .OptionsFind.ShowClearButton = True
                .OptionsFind.ShowFindButton = True
                .OptionsFind.SearchInPreview = False

                .OptionsFilter.AllowColumnMRUFilterList = True
                .OptionsFilter.AllowMRUFilterList = True
                .OptionsFilter.AllowFilterEditor = True
                .OptionsFilter.AllowMultiSelectInCheckedFilterPopup = True
                .OptionsFilter.DefaultFilterEditorView = FilterEditorViewMode.Text
                .OptionsFilter.ShowAllTableValuesInCheckedFilterPopup = True
                .OptionsFilter.ShowAllTableValuesInFilterPopup = True
                .OptionsFilter.UseNewCustomFilterDialog = True

                .OptionsSelection.MultiSelect = True
                .OptionsSelection.UseIndicatorForSelection = True
                .OptionsSelection.EnableAppearanceFocusedCell = False
                .OptionsSelection.EnableAppearanceFocusedRow = True
                ' Cell selection together with MultiSelect lets users select cell blocks, which
                ' the clipboard settings below copy as plain text with column headers.
                .OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect

                ' Columns keep their own widths instead of shrinking to fit the view;
                ' FormatColumns can call BestFitColumns to size them.
                .OptionsView.ColumnAutoWidth = False
                .OptionsView.RowAutoHeight = True
                .OptionsView.HeaderFilterButtonShowMode = DevExpress.XtraEditors.Controls.FilterButtonShowMode.SmartTag
                .OptionsView.EnableAppearanceEvenRow = True
                .OptionsView.EnableAppearanceOddRow = True
                .OptionsView.ShowIndicator = True
                .OptionsView.ShowFooter = True
                .OptionsView.ShowGroupPanel = False
                .OptionsView.WaitAnimationOptions = WaitAnimationOptions.Indicator
                .OptionsView.GroupFooterShowMode = GroupFooterShowMode.VisibleAlways
                ' No new-item row while browsing; SetGridForEditing moves it to the bottom.
                .OptionsView.NewItemRowPosition = NewItemRowPosition.None

                .OptionsCustomization.AllowColumnMoving = True
                .OptionsCustomization.AllowColumnResizing = True
                .OptionsCustomization.AllowFilter = True
                .OptionsCustomization.AllowGroup = True
                .OptionsCustomization.AllowQuickHideColumns = False
                .OptionsCustomization.AllowRowSizing = False
                .OptionsCustomization.AllowSort = True

                .OptionsHint.ShowCellHints = True
                .OptionsHint.ShowColumnHeaderHints = True
                .OptionsHint.ShowFooterHints = True

                ' Caches all row values when a row update begins.
                .OptionsBehavior.CacheValuesOnRowUpdating = DevExpress.Data.CacheRowValuesMode.CacheAll
                .OptionsBehavior.AllowAddRows = DefaultBoolean.False
                .OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
                .OptionsBehavior.AllowFixedGroups = DefaultBoolean.False
                .OptionsBehavior.ReadOnly = True

                .OptionsClipboard.CopyColumnHeaders = True
                .OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.PlainText

                .OptionsPrint.UsePrintStyles = True
                .OptionsPrint.AllowCancelPrintExport = True
                .OptionsPrint.AutoWidth = True
                ' The print and export progress window is shown only when the process runs in
                ' interactive mode.
                .OptionsPrint.ShowPrintExportProgress = Environment.UserInteractive

                .AppearancePrint.HeaderPanel.TextOptions.VAlignment = VertAlignment.Top
                .AppearancePrint.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap
                .AppearancePrint.Row.TextOptions.WordWrap = WordWrap.Wrap
                .AppearancePrint.OddRow.TextOptions.WordWrap = WordWrap.Wrap

                .Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Top
                .Appearance.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap

                .OptionsPrint.AutoWidth = True
                .OptionsMenu.ShowConditionalFormattingItem = True
                .OptionsMenu.ShowGroupSummaryEditorItem = True

                ' Saved layouts include appearance, format rules and all options. Together with
                ' the column flags below, this decides how a restored layout merges with the
                ' grid's current columns.
                .OptionsLayout.StoreAppearance = True
                .OptionsLayout.StoreFormatRules = True
                .OptionsLayout.StoreAllOptions = True
                .OptionsLayout.Columns.StoreAppearance = True
                .OptionsLayout.Columns.StoreAllOptions = True
                .OptionsLayout.Columns.AddNewColumns = True
                .OptionsLayout.Columns.RemoveOldColumns = False

            End With


            With gview.GridControl
                ' The embedded navigator has to be enabled for the button settings below to show.
                .UseEmbeddedNavigator = True
            End With

            Dim nav = gview.GridControl.EmbeddedNavigator
            With nav
                .TextLocation = NavigatorButtonsTextLocation.End
                .TextStringFormat = "{0} of {1}"
                ' The navigator is limited to moving between records: edit, append, remove,
                ' end-edit and cancel buttons are hidden.
                .Buttons.Edit.Visible = False
                .Buttons.First.Visible = True
                .Buttons.Last.Visible = True
                .Buttons.NextPage.Visible = True
                .Buttons.PrevPage.Visible = True
                .Buttons.EndEdit.Visible = False
                .Buttons.Append.Visible = False
                .Buttons.Remove.Visible = False
                .Buttons.CancelEdit.Visible = False
            End With
        Finally
            gview.EndUpdate()
        End Try
    End Sub


    ''' <summary>
    ''' Registers the shared editors on the grid control, then formats every column and optionally
    ''' fits widths. A null grid raises a NullReferenceException with a message rather than failing
    ''' on first use.
    ''' </summary>
    Public Shared Sub FormatColumns(grid As GridView, Resize As Boolean)
        If grid Is Nothing Then Throw New NullReferenceException("Parameter 'grid' is null!")
        ' The indicator is 10 pixels per digit of the row count plus 9: 250 rows gives "250",
        ' three digits, so 39 pixels; zero rows gives "0", so 19 pixels.
        grid.IndicatorWidth = 10 * grid.RowCount.ToString.Length + 9


        ' Each editor is created only when the control has no repository item with that name.
        ' Repeated calls therefore reuse the first editors, including their handlers, and never
        ' add duplicates. All views of the grid control share them.
        Dim textMultilineEdit As Misc.RepositoryItemMultiLineButtonEdit
        If grid.GridControl.RepositoryItems.Item("textMultilineEdit") Is Nothing Then
            textMultilineEdit = New Misc.RepositoryItemMultiLineButtonEdit
            With textMultilineEdit
                .Appearance.TextOptions.VAlignment = VertAlignment.Top
                .Name = "textMultilineEdit"
                .ExportMode = ExportMode.DisplayText
                ' The button opens the multi-line text editor service with the cell's current text
                ' and read-only state. A Nothing result leaves the text unchanged; any other
                ' result replaces it.
                AddHandler .ButtonClick, Sub(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
                                             Try
                                                 Dim tedit = CType(sender, BaseEdit)
                                                 tedit.Properties.ExportMode = ExportMode.DisplayText
                                                 Dim result = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowMultiLineTextEditor(tedit.Text, tedit.ReadOnly, True)
                                                 If (result IsNot Nothing) Then
                                                     tedit.Text = result
                                                 End If
                                             Catch ex As Exception
                                                 ' Failures in the dialog go to the application
                                                 ' exception handler rather than the debug handler
                                                 ' used for the column menu.
                                                 ExceptionHandler.HandleAppException(ex)
                                             End Try
                                         End Sub
            End With
            grid.GridControl.RepositoryItems.Add(textMultilineEdit)
        End If

        Dim textEditDefault As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textEdit") Is Nothing Then
            textEditDefault = New RepositoryItemTextEdit
            With textEditDefault
                .Name = "textEdit"
            End With
            grid.GridControl.RepositoryItems.Add(textEditDefault)
        End If

        Dim textIntegerEdit As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textIntegerEdit") Is Nothing Then
            textIntegerEdit = New RepositoryItemTextEdit
            With textIntegerEdit
                .Name = "textIntegerEdit"
                ' With MaskType.None the edit mask is stored but not enforced. Because
                ' UseMaskAsDisplayFormat is False, the shown text comes from the column's
                ' DisplayFormat set in FormatColumn.
                .Mask.EditMask = "#,##0"
                .Mask.UseMaskAsDisplayFormat = False
                .Mask.MaskType = MaskType.None
            End With
            grid.GridControl.RepositoryItems.Add(textIntegerEdit)
        End If

        Dim textIntegerEditNoFormat As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textIntegerEditNoFormat") Is Nothing Then
            textIntegerEditNoFormat = New RepositoryItemTextEdit
            With textIntegerEditNoFormat
                .Name = "textIntegerEditNoFormat"
                ' Same as textIntegerEdit but without group separators. FormatColumn uses it for
                ' the eventid and processid columns.
                .Mask.EditMask = "####"
                .Mask.UseMaskAsDisplayFormat = False
                .Mask.MaskType = MaskType.None
            End With
            grid.GridControl.RepositoryItems.Add(textIntegerEditNoFormat)
        End If

        Dim textDecimalEdit As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textDecimalEdit") Is Nothing Then
            textDecimalEdit = New RepositoryItemTextEdit
            With textDecimalEdit
                .Name = "textDecimalEdit"
                ' Matches the decimal display format FormatColumn applies: two to four decimal
                ' places.
                .Mask.EditMask = "#,##0.00##"
                .Mask.UseMaskAsDisplayFormat = False
                .Mask.MaskType = MaskType.None
            End With
            grid.GridControl.RepositoryItems.Add(textDecimalEdit)
        End If

        Dim textFullDateTimeEdit As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textFullDateTimeEdit") Is Nothing Then
            textFullDateTimeEdit = New RepositoryItemTextEdit
            With textFullDateTimeEdit
                ' Unlike the numeric editors, the date and time editors enforce a DateTime mask,
                ' so input must follow the pattern, here down to milliseconds.
                .Mask.MaskType = MaskType.DateTime
                .Mask.EditMask = "yyyy-MM-dd HH:mm:ss.fff"
                .Mask.UseMaskAsDisplayFormat = False
                .Name = "textFullDateTimeEdit"
            End With
            grid.GridControl.RepositoryItems.Add(textFullDateTimeEdit)
        End If

        Dim textTimeEditHHMMSS As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textTimeEditHHMMSS") Is Nothing Then
            textTimeEditHHMMSS = New RepositoryItemTextEdit
            With textTimeEditHHMMSS
                .Mask.MaskType = MaskType.DateTime
                .Mask.EditMask = "HH:mm:ss"
                .Mask.UseMaskAsDisplayFormat = False
                .Name = "textTimeEditHHMMSS"
            End With
            grid.GridControl.RepositoryItems.Add(textTimeEditHHMMSS)
        End If

        Dim textTimeEditHHMMSSFFF As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textTimeEditHHMMSSFFF") Is Nothing Then
            textTimeEditHHMMSSFFF = New RepositoryItemTextEdit
            With textTimeEditHHMMSSFFF
                .Mask.MaskType = MaskType.DateTime
                .Mask.EditMask = "HH:mm:ss.fff"
                .Mask.UseMaskAsDisplayFormat = False
                .Name = "textTimeEditHHMMSSFFF"
            End With
            grid.GridControl.RepositoryItems.Add(textTimeEditHHMMSSFFF)
        End If

        Dim textDateEdit As RepositoryItemTextEdit
        If grid.GridControl.RepositoryItems.Item("textDateEdit") Is Nothing Then
            textDateEdit = New RepositoryItemTextEdit
            With textDateEdit
                .Mask.MaskType = MaskType.DateTime
                .Name = "textDateEdit"
                ' "d" is the short date pattern of the current culture.
                .Mask.EditMask = "d"
                .Mask.UseMaskAsDisplayFormat = False
            End With
            grid.GridControl.RepositoryItems.Add(textDateEdit)
        End If
        Dim textCheckEdit As RepositoryItemCheckEdit
        If grid.GridControl.RepositoryItems.Item("textCheckEdit") Is Nothing Then
            textCheckEdit = New RepositoryItemCheckEdit
            With textCheckEdit
                .Name = "textCheckEdit"
                ' AllowGrayed gives a third, indeterminate state, so a Nullable(Of Boolean) cell
                ' holding null is shown distinctly from False.
                .AllowGrayed = True
            End With
            grid.GridControl.RepositoryItems.Add(textCheckEdit)
        End If
        Dim textUrlEdit As RepositoryItemHyperLinkEdit
        If grid.GridControl.RepositoryItems.Item("textUrlEdit") Is Nothing Then
            textUrlEdit = New RepositoryItemHyperLinkEdit
            With textUrlEdit
                ' Both flags restrict which clicks start the link, so plain clicks in the cell do
                ' not open it.
                .StartLinkOnClickingEmptySpace = False
                .SingleClick = False
                .Name = "textUrlEdit"
                .Mask.EditMask = ""
                .Mask.UseMaskAsDisplayFormat = False
            End With
            grid.GridControl.RepositoryItems.Add(textUrlEdit)
        End If


        ' Columns are formatted only after every editor is registered, because FormatColumn refers
        ' to editors by name.
        For Each col As GridColumn In grid.Columns
            FormatColumn(col)
        Next

        ' Widths are fitted after editors and display formats are in place, so the fit reflects
        ' the formatted text.
        If Resize Then grid.BestFitColumns(True)

    End Sub

    ''' <summary>
    ''' Sets caption, alignment, editor name and display format from the column type. The type
    ''' checks run in order and the first matching branch returns. Date and text columns also sample
    ''' up to 50 rows of the view to choose between editors. Only properties are changed; the ByRef
    ''' reference itself is never reassigned.
    ''' </summary>
    Public Shared Sub FormatColumn(ByRef col As GridColumn)
        Dim numrows2scan As Integer = 50
        ' The caption is always reset to the field name, replacing any caption set earlier.
        col.Caption = col.FieldName
        col.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
        col.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap
        'Check Boolean
        If col.ColumnType Is GetType(Boolean) OrElse col.ColumnType Is GetType(Nullable(Of Boolean)) Then
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
            col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Top
            col.ColumnEditName = "textCheckEdit"
            Return
        End If

        'Check Integers
        If col.ColumnType Is GetType(Integer) OrElse col.ColumnType Is GetType(Long) OrElse
           col.ColumnType Is GetType(Nullable(Of Integer)) OrElse col.ColumnType Is GetType(Nullable(Of Long)) OrElse
            col.ColumnType Is GetType(Byte) OrElse col.ColumnType Is GetType(Nullable(Of Byte)) OrElse
            col.ColumnType Is GetType(Short) OrElse col.ColumnType Is GetType(Nullable(Of Short)) Then
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Top
            ' Only the exact names eventid and processid, in any case, get the unformatted editor
            ' and no numeric format type.
            Select Case col.FieldName.ToLower
                Case "eventid", "processid"
                    col.ColumnEditName = "textIntegerEditNoFormat"
                    col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.None
                Case Else
                    col.ColumnEditName = "textIntegerEdit"
                    col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            End Select

            ' A format string that already exists is kept. Otherwise field names ending in "id"
            ' (any case) get "#", with no group separators: 12345 shows as "12345" instead of
            ' "12,345", and 0 shows as empty text because "#" prints no zero digit.
            If String.IsNullOrEmpty(col.DisplayFormat.FormatString) Then
                If col.FieldName.EndsWithInvariantCultureIgnoreCase("id") Then
                    col.DisplayFormat.FormatString = "#"
                Else
                    col.DisplayFormat.FormatString = "#,##0"
                End If

            End If

            Return
        End If

        'Check Doubles and Decimals
        If col.ColumnType Is GetType(Double) OrElse col.ColumnType Is GetType(Decimal) OrElse
            col.ColumnType Is GetType(Nullable(Of Double)) OrElse col.ColumnType Is GetType(Nullable(Of Decimal)) Then
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Top
            col.ColumnEditName = "textDecimalEdit"
            col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            If String.IsNullOrEmpty(col.DisplayFormat.FormatString) Then
                ' The format shows at least two and at most four decimals: 1234.5 shows as
                ' "1,234.50" and 1.23456 shows as "1.2346".
                col.DisplayFormat.FormatString = "#,##0.00##"
            End If
            Return
        End If

        'Check Dates and Timespans
        If col.ColumnType Is GetType(DateTimeOffset) OrElse col.ColumnType Is GetType(Nullable(Of DateTimeOffset)) Then
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Top
            col.ColumnEditName = "textFullDateTimeEdit"
            If String.IsNullOrEmpty(col.DisplayFormat.FormatString) Then
                col.DisplayFormat.FormatString = "G"
            End If
            Return
        End If
        ' TimeSpan columns are handled here the same way as DateTimeOffset, and this branch
        ' returns.
        If col.ColumnType Is GetType(TimeSpan) OrElse col.ColumnType Is GetType(Nullable(Of TimeSpan)) Then
            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Top
            col.ColumnEditName = "textFullDateTimeEdit"
            If String.IsNullOrEmpty(col.DisplayFormat.FormatString) Then
                col.DisplayFormat.FormatString = "G"
            End If
            Return
        End If
        ' Date and DateTime columns sample values to guess whether they hold times only, dates
        ' only, or full timestamps with or without milliseconds.
        If col.ColumnType Is GetType(Date) OrElse col.ColumnType Is GetType(Nullable(Of Date)) OrElse
       col.ColumnType Is GetType(DateTime) OrElse col.ColumnType Is GetType(Nullable(Of DateTime)) OrElse
       col.ColumnType Is GetType(TimeSpan) OrElse col.ColumnType Is GetType(Nullable(Of TimeSpan)) Then

            col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Top
            Dim DateStyle As String = ""
            ' The upper bound is inclusive, so up to 51 rows are checked. The next line stops the
            ' loop once i passes the last row: with 10 rows, i runs 0 to 9 and exits at 10.
            For i As Integer = 0 To Math.Min(numrows2scan, col.View.RowCount)
                If col.View.RowCount - 1 < i Then Exit For
                Dim curval = col.View.GetRowCellValue(i, col)
                ' Null and DBNull cells are skipped. If every sampled cell is empty, DateStyle
                ' stays "", the full date-time editor is chosen and the format string is left
                ' empty.
                If curval Is Nothing OrElse IsDBNull(curval) Then Continue For
                Dim Newdate As DateTime
                If col.ColumnType Is GetType(TimeSpan) OrElse col.ColumnType Is GetType(Nullable(Of TimeSpan)) Then
                    Newdate = New DateTime(CType(curval, TimeSpan).Ticks, DateTimeKind.Local)
                    Newdate = Newdate.AddYears(1899)
                Else
                    Newdate = CType(curval, Date)
                End If
                ' A value on 1 January of year 1, 1900 or 1970 is treated as a time carried on a
                ' placeholder day. With no milliseconds it suggests "T", but only if no style was
                ' chosen yet.
                If Newdate.Day = 1 And Newdate.Month = 1 And
               ((Newdate.Year = 1900 OrElse Newdate.Year = 1970) OrElse Newdate.Year = 1) And
                 Newdate.Millisecond = 0 Then
                    '#Time only
                    If DateStyle = "" Then DateStyle = "T"

                ElseIf Newdate.Day = 1 And Newdate.Month = 1 And
               ((Newdate.Year = 1900 OrElse Newdate.Year = 1970) OrElse Newdate.Year = 1) And
                  Newdate.Millisecond > 0 Then
                    ' A placeholder-day time with milliseconds upgrades "" or "T" to millisecond
                    ' time, but an earlier "d" is kept.
                    If DateStyle = "" OrElse DateStyle = "T" Then DateStyle = "HH:mm:ss.fff"

                ElseIf Newdate.Hour = 0 And Newdate.Minute = 0 And Newdate.Second = 0 And Newdate.Millisecond = 0 Then
                    '# Date Only
                    If DateStyle = "" Then DateStyle = "d"

                ElseIf Newdate.Millisecond <> 0 Then
                    'Precision to ms
                    DateStyle = "yyyy-MM-dd HH:mm:ss.fff"
                    ' A real date with non-zero milliseconds fixes the style at full millisecond
                    ' precision and ends the scan, since nothing later can change it.
                    Exit For
                Else
                    ' A real date with a time and no milliseconds sets "G", replacing any earlier
                    ' "T", "d" or millisecond time style. So one midnight row followed by one
                    ' 14:30 row ends as "G".
                    If DateStyle <> "yyyy-MM-dd HH:mm:ss.fff" Then DateStyle = "G"
                End If
            Next


            ' Styles map to editors; "G", "", and full millisecond precision all fall through to
            ' the full date-time editor.
            If DateStyle = "T" Then
                col.ColumnEditName = "textTimeEditHHMMSS"
            ElseIf DateStyle = "HH:mm:ss.fff" Then
                col.ColumnEditName = "textTimeEditHHMMSSFFF"
            ElseIf DateStyle = "d" Then
                col.ColumnEditName = "textDateEdit"
            Else
                col.ColumnEditName = "textFullDateTimeEdit"
            End If

            ' The format type becomes Custom unless it was already DateTime, so a DisplayFormat
            ' set to DateTime earlier is kept.
            If col.DisplayFormat.FormatType <> FormatType.DateTime Then
                col.DisplayFormat.FormatType = FormatType.Custom
            End If

            ' The sampled style becomes the display format only when none was set, and an empty
            ' DateStyle leaves it empty.
            If String.IsNullOrEmpty(col.DisplayFormat.FormatString) Then
                col.DisplayFormat.FormatString = DateStyle
            End If
            Return
        End If

        ' Every other type, including strings, is left-aligned and sampled to choose between the
        ' hyperlink and multi-line editors.
        col.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
        col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Top

        Dim foundLongStrings As Boolean = False
        Dim allEmpty As Boolean = True
        ' numrows starts at the sample size and drops by one for each well-formed absolute URI. It
        ' reaches zero only when every sampled cell is a URI. With three rows, three URIs give 0,
        ' but two URIs and one empty cell give 1.
        Dim numrows As Integer = Math.Min(numrows2scan, col.View.RowCount)
        For i As Integer = 0 To Math.Min(numrows2scan, col.View.RowCount) - 1
            ' Detection uses display text, so the column's display format affects whether a value
            ' looks like a URI.
            Dim curvaltext = col.View.GetRowCellDisplayText(i, col)
            If Not String.IsNullOrEmpty(curvaltext) Then
                allEmpty = False
                If Uri.IsWellFormedUriString(curvaltext, UriKind.Absolute) Then
                    numrows = numrows - 1
                Else
                    ' Text longer than 80 characters or containing CRLF stops the scan. The
                    ' current row was not subtracted, so numrows stays above zero and such a
                    ' column never gets the hyperlink editor.
                    If curvaltext.Length > 80 OrElse curvaltext.Contains(vbCrLf) Then
                        foundLongStrings = True
                        Exit For
                    End If
                End If
            End If
        Next

        ' The allEmpty check stops a grid with no rows, where numrows is also 0, from getting the
        ' hyperlink editor.
        If Not allEmpty AndAlso numrows = 0 Then
            col.ColumnEditName = "textUrlEdit"
            Return
        End If

        ' Any column that is not all URIs gets the multi-line button editor, whether or not long
        ' text was found.
        If Not foundLongStrings Then
            col.ColumnEditName = "textMultilineEdit"
        Else
            col.ColumnEditName = "textMultilineEdit"
        End If


    End Sub

    ''' <summary>
    ''' Returns the first row handle from 0 to RowCount-1 whose cell equals the value under
    ''' Object.Equals, or Integer.MinValue if none does. Nothing matches Nothing. Types must also
    ''' match: a boxed Integer 5 does not equal a boxed Long 5.
    ''' </summary>
    Public Shared Function GetRowHandleByColumnValue(view As GridView, Column As GridColumn, value As Object) As Integer
        Dim ror As Integer = Integer.MinValue
        For i As Integer = 0 To view.RowCount - 1
            If Object.Equals(view.GetRowCellValue(i, Column), value) Then Return i
        Next
        Return ror
    End Function

    ''' <summary>
    ''' Collects every matching row handle in ascending order, and returns an empty list when none
    ''' match.
    ''' </summary>
    Public Shared Function GetRowHandlesByColumnValue(view As GridView, Column As GridColumn, value As Object) As List(Of Integer)
        Dim ror As New List(Of Integer)
        For i As Integer = 0 To view.RowCount - 1
            Dim cellVal = view.GetRowCellValue(i, Column)
            ' A Nothing cell matches only a Nothing value. A DBNull cell does not match Nothing,
            ' because the comparison goes through DBNull.Equals.
            If cellVal Is Nothing AndAlso value Is Nothing Then
                ror.Add(i)
                Continue For
            End If
            If cellVal IsNot Nothing Then
                ' The cell's own Equals is used, so a non-null cell never matches a Nothing value,
                ' and boxed numbers of different types do not match.
                If cellVal.Equals(value) Then
                    ror.Add(i)
                End If
            End If
        Next
        Return ror
    End Function

End Class
End Namespace
