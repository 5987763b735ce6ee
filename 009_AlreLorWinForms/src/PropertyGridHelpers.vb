' Hides rows of a DevExpress PropertyGridControl by matching each row's dotted caption path
' against a set of names. A nested RowOperation is run over every row through
' RowsIterator.DoOperation. For each row it walks up the ParentRow chain to build a path such as
' "Appearance.RowHeight". In hide mode it hides rows on the list; in show-only mode it hides rows
' that are not on it. Each public Set...Object method builds its own fixed set on first use,
' caches it in a field and passes it to one of those two modes. Rows are only ever hidden, or
' turned blue under an attached debugger, and never shown again, so successive calls on the same
' rows add to one another.
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Rows
''' <summary>
''' One instance wraps one grid and keeps one lazily built name set per kind of inspected object, so
''' repeated calls reuse the same set instead of rebuilding it.
''' </summary>
Public Class PropertyGridHelpers
    ''' <summary>
    ''' Per-row visibility check that the grid's RowsIterator calls once for each row; the name list
    ''' and the mode are fixed in the constructor.
    ''' </summary>
    Private Class CheckRowVisibilityOperation
        Inherits RowOperation

        ''' <summary>
        ''' True means the list names the rows to hide; False means the list names the only rows to
        ''' keep, and every other row is hidden.
        ''' </summary>
        Private m_bHideTheseProperties As Boolean = True
        ''' <summary>
        ''' Holds the caller's set by reference, not a copy. Lookups scan it entry by entry, so its
        ''' sort order only affects the order of the scan.
        ''' </summary>
        Private m_listOfPropertyNames As Collections.Generic.SortedSet(Of String)
        Public Sub New(ByRef listOfPropertyNames As Collections.Generic.SortedSet(Of String), ByVal bHideTheseProperties As Boolean)
            m_listOfPropertyNames = listOfPropertyNames
            m_bHideTheseProperties = bHideTheseProperties
        End Sub
        ''' <summary>
        ''' Returns True on the first entry that matches the full dotted caption path. An entry
        ''' matches either exactly or, when it ends in ".*", as a prefix. For example,
        ''' "Appearance.Appearance.*" matches "Appearance.Appearance.FocusedCell" and also
        ''' "Appearance.Appearance" itself.
        ''' </summary>
        Private Function IsPropeortyCaptionInList(ByVal propertyCaption As String) As Boolean
            For Each listItem In m_listOfPropertyNames
                ' Only a trailing ".*" turns an entry into a prefix pattern. An asterisk anywhere
                ' else is compared literally, and none of the sets built in this class use the
                ' wildcard form.
                Dim bIsWildCardSearch = listItem.EndsWith(".*")
                Dim smallerListItem = listItem
                If bIsWildCardSearch Then
                    ' Cuts off the two characters ".*". The remaining text is tested with
                    ' StartsWith, which needs no dot after it, so "Data.*" becomes "Data" and
                    ' would also match a caption path such as "DataSource".
                    smallerListItem = listItem.Substring(0, listItem.Length - 2)
                    If propertyCaption.StartsWith(smallerListItem) Then Return True
                Else
                    ' A non-wildcard entry has to equal the whole path, so "Options.OptionsFilter"
                    ' matches that row but not "Options.OptionsFilter.Something" beneath it.
                    If propertyCaption = smallerListItem Then Return True
                End If
            Next
            ' An empty set ends up here for every row. In show-only mode that hides the whole
            ' grid; in hide mode it hides nothing.
            Return False
        End Function
        ''' <summary>
        ''' Builds the row's caption path from the root down, decides from the mode whether the row
        ''' should go, then hides it or, under a debugger, colors it.
        ''' </summary>
        Public Overrides Sub Execute(ByVal r As BaseRow)
            ' This flag is fixed at True, so whether a debugger is attached alone decides between
            ' coloring a row and hiding it.
            Dim bIsBeingDebugged = True

            'Create a unique string of the property
            Dim largerNameOfRow As BaseRow = r
            ' The walk runs from the row up to the root, so a stack reverses it. Popping then
            ' yields the root caption first, for example "Appearance", "Appearance",
            ' "FocusedCell".
            Dim propertyNameStack As New Stack()
            ' A top-level row has no ParentRow, so its path is just its own caption, such as
            ' "Misc".
            While largerNameOfRow IsNot Nothing
                propertyNameStack.Push(largerNameOfRow.Properties.Caption)
                largerNameOfRow = largerNameOfRow.ParentRow
            End While
            ' Puts a dot before every segment except the first. The three pops above give
            ' "Appearance.Appearance.FocusedCell", which is the form used by every entry in the
            ' sets below.
            Dim bIsFirstRow = True
            Dim nameOfRow = New StringBuilder
            While propertyNameStack.Count > 0
                If (Not bIsFirstRow) Then
                    nameOfRow.Append(".")
                End If
                nameOfRow.Append(propertyNameStack.Pop())
                bIsFirstRow = False
            End While

            'Check to see if that string is IN the list of properites
            Dim stringResultOfRow As String = nameOfRow.ToString()
            ' Stays False for a row that the current mode keeps, and such a row is left untouched
            ' rather than made visible.
            Dim bHideRows = False
            ' Hide mode: a row goes when its path is on the list.
            If (m_bHideTheseProperties = True AndAlso IsPropeortyCaptionInList(stringResultOfRow)) Then
                bHideRows = True
            ElseIf (m_bHideTheseProperties = False AndAlso Not IsPropeortyCaptionInList(stringResultOfRow)) Then
                bHideRows = True
            End If

            If (bHideRows) Then

                'Hide the row OR turn it blue
                If (bIsBeingDebugged And Diagnostics.Debugger.IsAttached) Then
                    r.Appearance.ForeColor = Color.Blue
                Else
                    ' Visible is only ever set to False here. A later call with a different list
                    ' cannot bring back a row that an earlier call hid.
                    r.Visible = False
                End If

            End If
        End Sub
    End Class

    ''' <summary>
    ''' Target grid, set once in the constructor. It must not be Nothing, or the first visibility
    ''' call fails when it reaches RowsIterator.
    ''' </summary>
    Private m_grdProperties As PropertyGridControl
    ''' <summary>
    ''' Each cached set starts as Nothing and is filled on the first call of its Set...Object
    ''' method. That method then reuses the set on every later call.
    ''' </summary>
    Private m_ignoreProperties As Collections.Generic.SortedSet(Of String) = Nothing
    Private m_ignorePropertiesCoulumn As Collections.Generic.SortedSet(Of String) = Nothing
    Private m_ignorePropertiestChartControl As Collections.Generic.SortedSet(Of String) = Nothing
    Private m_ignorePivotGridProperties As Collections.Generic.SortedSet(Of String) = Nothing
    Private m_ignorePivotGridCoulumnProperties As Collections.Generic.SortedSet(Of String) = Nothing
    Private m_onlytheseSetTreeMapFlatDataAdapterPropertiesObject As Collections.Generic.SortedSet(Of String) = Nothing
    ''' <summary>
    ''' Only stores the grid; no rows are touched until one of the visibility methods runs.
    ''' </summary>
    Public Sub New(ByVal grdProperties As PropertyGridControl)
        m_grdProperties = grdProperties
    End Sub
    ''' <summary>
    ''' Hides every row whose caption path is not in the set. The check only covers rows the grid
    ''' holds at the time of the call, so it has to be repeated after the grid's rows change.
    ''' </summary>
    Public Sub ShowOnlyTheseProperties(ByRef onlytheseProperties As Collections.Generic.SortedSet(Of String))
        Dim checkRowVisibilityOperation = New CheckRowVisibilityOperation(onlytheseProperties, False)
        m_grdProperties.RowsIterator.DoOperation(checkRowVisibilityOperation)
    End Sub
    ''' <summary>
    ''' Hides every row whose caption path is in the set, across the whole grid, using the same
    ''' per-row check as ShowOnlyTheseProperties.
    ''' </summary>
    Public Sub HideTheseProperties(ByRef ignoreProperties As Collections.Generic.SortedSet(Of String))
        Dim checkRowVisibilityOperation = New CheckRowVisibilityOperation(ignoreProperties, True)
        m_grdProperties.RowsIterator.DoOperation(checkRowVisibilityOperation)
    End Sub
    ''' <summary>
    ''' Builds the list of grid-view rows to hide on first call, then hides them. Later calls skip
    ''' the build and apply the cached set again.
    ''' </summary>
    Public Sub SetGridViewPropertiesObject()
        If m_ignoreProperties Is Nothing Then
            m_ignoreProperties = New Collections.Generic.SortedSet(Of String)
            With m_ignoreProperties
                'This internal property can't be hidden by custom row formatting
                .Add("Appearance.AppearancePrint")

                .Add("Appearance.BorderStyle")
                .Add("Appearance.ChildGridLevelName")
                .Add("Appearance.ColumnPanelRowHeight")
                .Add("Appearance.DetailHeight")
                .Add("Appearance.DetailTabHeaderLocation")
                .Add("Appearance.DetailVerticalIndent")
                .Add("Appearance.FixedLineWidth")
                .Add("Appearance.FocusRectStyle")
                .Add("Appearance.FooterPanelHeight")
                ' SortedSet.Add returns False for a value already present and leaves the set
                ' unchanged, so a repeated entry such as this one has no further effect.
                .Add("Appearance.GroupFormat")
                .Add("Appearance.GroupFormat")
                .Add("Appearance.GroupRowHeight")
                .Add("Appearance.Images")
                .Add("Appearance.IndicatorWidth")
                .Add("Appearance.LevelIndent")
                .Add("Appearance.NewItemRowText")
                .Add("Appearance.PaintStyleName")
                .Add("Appearance.PreviewIndent")
                .Add("Appearance.PreviewLineCount")
                .Add("Appearance.RowHeight")
                .Add("Appearance.RowSeparatorHeight")
                .Add("Appearance.VertScrollTipFieldName")
                .Add("Appearance.ViewCaptionHeight")
                .Add("Appearance.Appearance.ColumnFilterButton")
                .Add("Appearance.Appearance.ColumnFilterButtonActive")
                .Add("Appearance.Appearance.CustomizationFormHint")
                .Add("Appearance.Appearance.DetailTip")
                .Add("Appearance.Appearance.Empty")
                .Add("Appearance.Appearance.EvenRow.Options")
                .Add("Appearance.Appearance.FilterCloseButton")
                .Add("Appearance.Appearance.FilterPanel")
                .Add("Appearance.Appearance.FixedLine")
                .Add("Appearance.Appearance.FocusedCell")
                .Add("Appearance.Appearance.FocusedRow.Options")
                .Add("Appearance.Appearance.FooterPanel")
                .Add("Appearance.Appearance.GroupButton")
                .Add("Appearance.Appearance.GroupFooter")
                .Add("Appearance.Appearance.GroupPanel")
                .Add("Appearance.Appearance.GroupRow.Options")
                .Add("Appearance.Appearance.HeaderPanel")
                .Add("Appearance.Appearance.HideSelectionRow")
                .Add("Appearance.Appearance.HorzLine")
                .Add("Appearance.Appearance.OddRow.Options")
                .Add("Appearance.Appearance.Preview.Options")
                .Add("Appearance.Appearance.Row.Options")
                .Add("Appearance.Appearance.RowSeparator")
                .Add("Appearance.Appearance.SelectedRow.Options")
                .Add("Appearance.Appearance.TopNewRow")
                .Add("Appearance.Appearance.VertLine")
                .Add("Appearance.Appearance.ViewCaption.Options")
                .Add("Appearance.AppearancePrint")
                ' Bare category names match only the row whose path is exactly that caption, that
                ' is the top-level category row, and not paths such as "Data.X" beneath it.
                .Add("Data")
                .Add("Misc")
                .Add("Behavior")

                ' Entries here are three captions deep, category "Options", then the options
                ' group, then the property, matching the path Execute builds.
                .Add("Options.OptionsBehavior.AllowFixedGroups")
                .Add("Options.OptionsBehavior.AllowIncrementalSearch")
                .Add("Options.OptionsBehavior.AllowPartialRedrawOnScrolling")
                .Add("Options.OptionsBehavior.AllowPixelScrolling")
                .Add("Options.OptionsBehavior.AutoPopulateColumns")
                .Add("Options.OptionsBehavior.AutoUpdateTotalSummary")
                .Add("Options.OptionsBehavior.CacheValuesOnRowUpdating")
                .Add("Options.OptionsBehavior.EditorShowMode")
                .Add("Options.OptionsBehavior.FocusLeaveOnTab")
                .Add("Options.OptionsBehavior.ImmediateUpdateRowPosition")
                .Add("Options.OptionsBehavior.KeepFocusedRowOnUpdate")
                .Add("Options.OptionsBehavior.KeepGroupExpandedOnSorting")
                .Add("Options.OptionsBehavior.SmartVertScrollBar")
                ' Naming a whole options group matches the group row only, because without ".*"
                ' its child paths do not equal this entry.
                .Add("Options.OptionsDetail")
                .Add("Options.OptionsEditForm")
                .Add("Options.OptionsFilter")
                .Add("Options.OptionsFind.SearchInPreview")
                .Add("Options.OptionsHint")
                .Add("Options.OptionsLayout")
                .Add("Options.OptionsMenu.ShowAddNewSummaryItem")
                .Add("Options.OptionsMenu.ShowAddNewSummaryItem")
                .Add("Options.OptionsMenu.ShowAutoFilterRowItem")
                .Add("Options.OptionsMenu.ShowDateTimeGroupIntervalItems")
                .Add("Options.OptionsMenu.ShowGroupSortSummaryItems")
                .Add("Options.OptionsMenu.ShowGroupSummaryEditorItem")
                .Add("Options.OptionsMenu.ShowSplitItem")
                .Add("Options.OptionsNavigation")
                .Add("Options.OptionsSelection.EnableAppearanceFocusedCell")
                .Add("Options.OptionsSelection.EnableAppearanceFocusedRow")
                .Add("Options.OptionsSelection.EnableAppearanceHideSelection")
                .Add("Options.OptionsSelection.InvertSelection")
                .Add("Options.OptionsSelection.ShowCheckBoxSelectorInColumnHeader")
                .Add("Options.OptionsSelection.ShowCheckBoxSelectorInGroupRow")
                .Add("Options.OptionsSelection.ShowCheckBoxSelectorInPrintExport")
                .Add("Options.OptionsSelection.UseIndicatorForSelection")
                .Add("Options.OptionsView.AllowGlyphSkinning")
                .Add("Options.OptionsView.AllowHtmlDrawGroups")
                .Add("Options.OptionsView.AllowHtmlDrawHeaders")
                .Add("Options.OptionsView.AnimationType")
                .Add("Options.OptionsView.AutoCalcPreviewLineCount")
                .Add("Options.OptionsView.BestFitMaxRowCount")
                .Add("Options.OptionsView.BestFitUseErrorInfo")
                .Add("Options.OptionsView.GroupDrawMode")
                .Add("Options.OptionsView.HeaderFilterButtonShowMode")
                .Add("Options.OptionsView.NewItemRowPosition")
                .Add("Options.OptionsView.ShowButtonMode")
                .Add("Options.OptionsView.ShowChildrenInGroupPanel")
                .Add("Options.OptionsView.ShowDetailButtons")
                .Add("Options.OptionsView.WaitAnimationOptions")
                ' Several Options entries from the block above appear again from here on, and as
                ' duplicates they add nothing to the set.
                .Add("Options.OptionsBehavior.CacheValuesOnRowUpdating")
                .Add("Options.OptionsBehavior.AutoPopulateColumns")
                .Add("Options.OptionsBehavior.AutoUpdateTotalSummary")
                .Add("Options.OptionsBehavior.EditorShowMode")
                .Add("Options.OptionsBehavior.FocusLeaveOnTab")
                .Add("Options.OptionsBehavior.ImmediateUpdateRowPosition")
                .Add("Options.OptionsBehavior.KeepFocusedRowOnUpdate")
                .Add("Options.OptionsBehavior.SmartVertScrollBar")
                .Add("Options.OptionsImageLoad")
                .Add("Options.OptionsMenu.ShowAutoFilterRowItem")
                .Add("Options.OptionsMenu.ShowConditionalFormattingItem")
                .Add("Options.OptionsMenu.ShowDateTimeGroupIntervalItems")
                .Add("Options.OptionsMenu.ShowGroupSortSummaryItems")
                .Add("Options.OptionsMenu.ShowGroupSummaryEditorItem")
                .Add("Options.OptionsMenu.ShowSplitItem")
                .Add("Options.OptionsMenu.ShowAddNewSummaryItem")
                .Add("Options.OptionsPrint.AllowCancelPrintExport")
                .Add("Options.OptionsPrint.AutoResetPrintDocument")
                .Add("Options.OptionsPrint.PrintPreview")
                .Add("Options.OptionsPrint.ShowPrintExportProgress")
                .Add("Options.OptionsPrint.SplitCellPreviewAcrossPages")
                .Add("Options.OptionsPrint.UsePrintStyles")
                .Add("Options.OptionsSelection.CheckBoxSelectorColumnWidth")
                .Add("Options.OptionsSelection.EnableAppearanceFocusedCell")
                .Add("Options.OptionsSelection.EnableAppearanceFocusedRow")
                .Add("Options.OptionsSelection.EnableAppearanceHideSelection")
                .Add("Options.OptionsSelection.ResetSelectionClickOutsideCheckboxSelector")
                .Add("Options.OptionsSelection.ShowCheckBoxSelectorInColumnHeader")
                .Add("Options.OptionsSelection.ShowCheckBoxSelectorInGroupRow")
                .Add("Options.OptionsSelection.ShowCheckBoxSelectorInPrintExport")
                .Add("Options.OptionsSelection.UseIndicatorForSelection")
                .Add("Options.OptionsView.AllowGlyphSkinning")
                .Add("Options.OptionsView.AllowHtmlDrawGroups")
                .Add("Options.OptionsView.AllowHtmlDrawHeaders")
                .Add("Options.OptionsView.AnimationType")
                .Add("Options.OptionsView.AutoCalcPreviewLineCount")
                .Add("Options.OptionsView.BestFitUseErrorInfo")
                .Add("Options.OptionsView.BestFitMaxRowCount")
                .Add("Options.OptionsView.GroupDrawMode")
                .Add("Options.OptionsView.HeaderFilterButtonShowMode")
                .Add("Options.OptionsView.ShowButtonMode")
                .Add("Options.OptionsView.ShowChildrenInGroupPanel")
                .Add("Options.OptionsView.ShowDetailButtons")
                .Add("Options.OptionsView.ShowFilterPanelMode")
                .Add("Options.OptionsView.ShowGroupExpandCollapseButtons")
                .Add("Options.OptionsView.ShowPreviewRowLines")
            End With
        End If
        ' Every set built in this class has entries, so this check only skips the call if a set
        ' has been emptied.
        If m_ignoreProperties.Count > 0 Then HideTheseProperties(m_ignoreProperties)
    End Sub


    ''' <summary>
    ''' Same lazy build-and-hide pattern as SetGridViewPropertiesObject, using its own cached set of
    ''' column rows.
    ''' </summary>
    Public Sub SetGridCoulumnPropertiesObject()
        If m_ignorePropertiesCoulumn Is Nothing Then
            m_ignorePropertiesCoulumn = New Collections.Generic.SortedSet(Of String)
            With m_ignorePropertiesCoulumn
                'This internal property can't be hidden by custom row formatting
                .Add("Appearance.AppearanceCell.Options")
                .Add("Appearance.GroupFormat")
                .Add("Appearance.AppearanceHeader")
                .Add("Appearance.ImageIndex")
                .Add("Appearance.ShowButtonMode")
                .Add("Appearance.CustomizationCaption")
                .Add("Appearance.Image")
                .Add("Appearance.ImageAlignment")
                .Add("Options.OptionsColumn.AllowIncrementalSearch")
                .Add("Options.OptionsColumn.ShowInCustomizationForm")
                .Add("Data.ColumnEdit")
                ' Duplicate of the previous entry; Add returns False and the set keeps one copy.
                .Add("Data.ColumnEdit")
                .Add("Data.SummaryItem.Tag")
                .Add("Data.FieldName")
                .Add("Data.FieldNameSortGroup")
                .Add("Data.GroupIndex")
                .Add("Data.ShowUnboundExpressionMenu")
                .Add("Data.Tag")
                .Add("Data.UnboundExpression")
                .Add("Options.OptionsColumn.ShowInCustomizationForm")
                .Add("Options.OptionsEditForm")
                .Add("Options.OptionsFilter")

            End With
        End If
        If m_ignorePropertiesCoulumn.Count > 0 Then HideTheseProperties(m_ignorePropertiesCoulumn)
    End Sub
    ''' <summary>
    ''' Builds and applies the hide list for chart-control rows. Top-level categories such as
    ''' "Accessibility", "Focus" and "Layout" match only their own category rows.
    ''' </summary>
    Public Sub SetChartControlPropertiesObject()
        If m_ignorePropertiestChartControl Is Nothing Then
            m_ignorePropertiestChartControl = New Collections.Generic.SortedSet(Of String)
            With m_ignorePropertiestChartControl
                .Add("Accessibility")
                .Add("Appearance.Cursor")
                .Add("Appearance.LookAndFeel")
                .Add("Appearance.AppearanceName")
                .Add("Appearance.UseWaitCursor")
                .Add("Behavior.AllowDrop")
                .Add("Behavior.AutoBindingSettingsEnabled")
                .Add("Behavior.AutoLayoutSettingsEnabled")
                .Add("Behavior.CacheToMemory")
                .Add("Behavior.ContextMenuStrip")
                .Add("Behavior.Enabled")
                .Add("Behavior.HardwareAcceleration")
                .Add("Behavior.ImeMode")
                .Add("Behavior.RefreshDataOnRepaint")
                .Add("Behavior.RuntimeHitTesting")
                .Add("Behavior.RuntimeSelection")
                ' Three-level path: category "Behavior", the SmallChartText row, then its
                ' Antialiasing child.
                .Add("Behavior.SmallChartText.Antialiasing")
                .Add("Behavior.EmptyChartText.Antialiasing")
                .Add("Behavior.TabIndex")
                .Add("Behavior.TabStop")
                .Add("Behavior.Visible")
                .Add("Focus")
                .Add("Layout")
                .Add("Misc")
            End With
        End If
        If m_ignorePropertiestChartControl.Count > 0 Then HideTheseProperties(m_ignorePropertiestChartControl)
    End Sub
    ''' <summary>
    ''' Hides pivot-grid rows with the same lazy build-and-hide pattern. Whole groups like
    ''' "Options.OptionsPrint" match only the group row itself.
    ''' </summary>
    Public Sub SetPivotGridPropertiesObject()
        If m_ignorePivotGridProperties Is Nothing Then
            m_ignorePivotGridProperties = New Collections.Generic.SortedSet(Of String)
            With m_ignorePivotGridProperties
                .Add("Accessibility")
                .Add("Appearance.Appearance.ColumnHeaderArea")
                .Add("Appearance.Appearance.CustomTotalCell")
                .Add("Appearance.Appearance.DataHeaderArea")
                .Add("Appearance.Appearance.Empty")
                .Add("Appearance.Appearance.ExpandButton")
                .Add("Appearance.Appearance.FieldHeader")
                .Add("Appearance.Appearance.FieldValue")
                .Add("Appearance.Appearance.FieldValueGrandTotal")
                .Add("Appearance.Appearance.FieldValueTotal")
                .Add("Appearance.Appearance.FilterHeaderArea")
                .Add("Appearance.Appearance.FilterSeparator")
                .Add("Appearance.Appearance.FocusedCell")
                .Add("Appearance.Appearance.HeaderArea")
                .Add("Appearance.Appearance.HeaderFilterButton")
                .Add("Appearance.Appearance.HeaderFilterButtonActive")
                .Add("Appearance.Appearance.HeaderGroupLine")
                .Add("Appearance.Appearance.Lines")
                .Add("Appearance.Appearance.PrefilterPanel")
                .Add("Appearance.Appearance.RowHeaderArea")
                .Add("Appearance.Appearance.SelectedCell")
                .Add("Appearance.Appearance.SortByColumnIndicatorImage")
                .Add("Appearance.AppearancePrint")
                .Add("Appearance.BackColor")
                .Add("Appearance.BorderStyle")
                .Add("Appearance.Cursor")
                .Add("Appearance.ForeColor")
                .Add("Appearance.HeaderImages")
                .Add("Appearance.LookAndFeel")
                .Add("Appearance.RightToLeft")
                .Add("Appearance.ToolTipController")
                .Add("Appearance.UseDisabledStatePainter")
                .Add("Appearance.UseWaitCursor")
                .Add("Appearance.ValueImages")
                ' Top-level categories listed here, like "Behavior" and "Data", match only their
                ' category rows, as in the grid-view list.
                .Add("Behavior")
                .Add("Data")
                .Add("Focus")
                .Add("Layout")
                .Add("Misc")
                .Add("Options.OptionsChartDataSource.DataProvideMode")
                .Add("Options.OptionsChartDataSource.DataProvidePriority")
                .Add("Options.OptionsChartDataSource.ProvideColumnCustomTotals")
                .Add("Options.OptionsBehavior.ApplyBestFitOnFieldDragging")
                .Add("Options.OptionsBehavior.BestFitConsiderCustomAppearance")
                .Add("Options.OptionsBehavior.BestFitMode")
                .Add("Options.OptionsBehavior.EditorShowMode")
                .Add("Options.OptionsBehavior.LoadingPanelDelay")
                .Add("Options.OptionsBehavior.RepaintGridOnFocusedCellChanged")
                .Add("Options.OptionsBehavior.SortBySummaryDefaultOrder")
                .Add("Options.OptionsBehavior.UseAsyncMode")
                .Add("Options.OptionsCustomization")
                .Add("Options.OptionsDataField")
                .Add("Options.OptionsFilterPopup")
                .Add("Options.OptionsHint")
                .Add("Options.OptionsLayout")
                .Add("Options.OptionsMenu")
                .Add("Options.OptionsOLAP")
                .Add("Options.OptionsPrint")
                .Add("Options.OptionsSelection")
                .Add("Options.OptionsView.AllowGlyphSkinning")
                .Add("Options.OptionsView.DrawFocusedCellRect")
                .Add("Options.OptionsView.FilterSeparatorBarPadding")
                .Add("Options.OptionsView.GroupFieldsInCustomizationWindow")
                .Add("Options.OptionsView.HeaderFilterButtonShowMode")
                .Add("Options.OptionsView.HeaderHeightOffset")
                .Add("Options.OptionsView.HeaderWidthOffset")
                .Add("Options.OptionsView.RowTreeOffset")
                .Add("Options.OptionsView.RowTreeWidth")
                .Add("Options.OptionsView.ShowButtonMode")
                .Add("Options.OptionsView.ShowFilterSeparatorBar")
            End With
        End If
        If m_ignorePivotGridProperties.Count > 0 Then HideTheseProperties(m_ignorePivotGridProperties)
    End Sub
    ''' <summary>
    ''' Same lazy build-and-hide pattern, applied to the rows of a single pivot-grid field.
    ''' </summary>
    Public Sub SetPivotGridFieldPropertiesObject()
        If m_ignorePivotGridCoulumnProperties Is Nothing Then
            m_ignorePivotGridCoulumnProperties = New Collections.Generic.SortedSet(Of String)
            With m_ignorePivotGridCoulumnProperties
                .Add("Appearance.Appearance.Header")
                .Add("Appearance.Appearance.Value")
                .Add("Appearance.Appearance.ValueGrandTotal")
                .Add("Appearance.Appearance.ValueTotal")
                .Add("Appearance.ColumnValueLineCount")
                .Add("Appearance.EmptyValueText")
                .Add("Appearance.ImageIndex")
                .Add("Appearance.RowValueLineCount")
                .Add("Appearance.ToolTips")
                .Add("Appearance.TotalValueFormat")
                .Add("Appearance.ValueFormat")
                .Add("Behavior.AllowedAreas")
                .Add("Behavior.CustomTotals")
                .Add("Behavior.SortBySummaryInfo")
                .Add("Behavior.TotalsVisibility")
                .Add("Data.SortMode")
                .Add("Data.Tag")
                .Add("Editing")
                .Add("Misc")
                ' The repeated "Options" reflects a category caption followed by a nested row that
                ' also has the caption "Options".
                .Add("Options.Options.AllowDrag")
                .Add("Options.Options.AllowEdit")
                .Add("Options.Options.AllowExpand")
                .Add("Options.Options.AllowFilter")
                .Add("Options.Options.AllowFilterBySummary")
                .Add("Options.Options.AllowHide")
                .Add("Options.Options.AllowRunTimeSummaryChange")
                .Add("Options.Options.AllowSort")
                .Add("Options.Options.AllowSortBySummary")
                .Add("Options.Options.GroupFilterMode")
                .Add("Options.Options.IsFilterRadioMode")
                .Add("Options.Options.OLAPFilterByUniqueName")
                .Add("Options.Options.OLAPFilterUsingWhereClause")
                .Add("Options.Options.OLAPUseNonEmpty")
                .Add("Options.Options.ReadOnly")
                .Add("Options.Options.ShowButtonMode")
                .Add("Options.Options.ShowCustomTotals")
                .Add("Options.Options.ShowInCustomizationForm")
                .Add("Options.Options.ShowInPrefilter")
                .Add("Options.Options.ShowUnboundExpressionMenu")
            End With
        End If
        If m_ignorePivotGridCoulumnProperties.Count > 0 Then HideTheseProperties(m_ignorePivotGridCoulumnProperties)
    End Sub

    ''' <summary>
    ''' Unlike the other Set...Object methods, this one uses show-only mode: every row whose path is
    ''' not in this set is hidden.
    ''' </summary>
    Public Sub SetTreeMapFlatDataAdapterPropertiesObject()
        If m_onlytheseSetTreeMapFlatDataAdapterPropertiesObject Is Nothing Then
            'This is the setting that make a live treemap
            m_onlytheseSetTreeMapFlatDataAdapterPropertiesObject = New Collections.Generic.SortedSet(Of String)
            With m_onlytheseSetTreeMapFlatDataAdapterPropertiesObject
                ' "Data" and "Misc" are listed alongside their children because show-only mode
                ' hides any row whose exact path is missing, category rows included. Without
                ' "Data", the "Data" row above LabelDataMember would be hidden.
                .Add("Data")
                .Add("Data.LabelDataMember")
                .Add("Data.ValueDataMember")
                .Add("Misc")
                .Add("Misc.GroupDataMembers")
            End With
        End If
        ' Calls ShowOnlyTheseProperties, so any row outside the five listed paths is hidden. Under
        ' an attached debugger those rows are colored blue instead.
        If m_onlytheseSetTreeMapFlatDataAdapterPropertiesObject.Count > 0 Then ShowOnlyTheseProperties(m_onlytheseSetTreeMapFlatDataAdapterPropertiesObject)
    End Sub
End Class
