' A modal editor for a grid view's style format conditions. The constructor takes a column,
' centres the form over the parent and calls FillData, which fills the column drop-down and the
' condition list from the view's FormatConditions. Selecting a list item hands the matching
' condition to conditionsItem1 for editing. Add, Remove, Load and Save change the view's
' FormatConditions collection directly, so every edit applies to the grid at once. Load and Save
' use the view's XML layout with only appearance data stored.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports AlreLor.Services.UI

Public Class frmConditionsEditor
    Inherits XtraForm

    ''' <summary>
    ''' The view that owns the column passed in. Every condition added, removed or loaded lives in
    ''' its FormatConditions.
    ''' </summary>
    Dim gridView As GridView
    ''' <summary>
    ''' The column that new conditions get bound to. It changes whenever the drop-down selection
    ''' changes.
    ''' </summary>
    Dim column As GridColumn

    Sub New(column As GridColumn, parent As System.Windows.Forms.Form)
        If column Is Nothing Then
            Throw New Exception("Conditional formatting: there is no selected column or there are no columns in result grid view")
        End If

        gridView = TryCast(column.View, GridView)
        Me.column = column

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If Not parent Is Nothing Then
            ' Integer division centres the form over the parent. For example, a parent at Left 100
            ' and Width 800 with this form at Width 400 gives 100 + (800 - 400) \ 2 = 300.
            Me.Left = parent.Left + (parent.Width - Me.Width) \ 2
            Me.Top = parent.Top + (parent.Height - Me.Height) \ 2
        End If
        If Not Me.column Is Nothing Then
            Me.Text = String.Format("Conditional formatting for the column [{0}]", Me.column.GetTextCaption())
        Else
            Me.Text = "Conditional formatting"
        End If

        ' Runs after InitializeComponent, because it fills controls the designer creates.
        FillData()
    End Sub

    Private Sub FillData()
        ddlColumns.Properties.Items.Clear()
        Dim lColumn As DevExpress.XtraGrid.Columns.GridColumn
        For Each lColumn In gridView.Columns
            ddlColumns.Properties.Items.Add(lColumn)
        Next

        If Not column Is Nothing Then
            ' Setting the selection raises ddlColumns_SelectedIndexChanged, which reassigns column
            ' and the caption.
            ddlColumns.SelectedItem = column
        ElseIf ddlColumns.Properties.Items.Count > 0 Then
            ddlColumns.SelectedIndex = 0
        End If

        FormatItemList.Items.Clear()
        If gridView Is Nothing OrElse column Is Nothing Then Return
        For i As Integer = 0 To gridView.FormatConditions.Count - 1
            ' Conditions with no column are left out of the list.
            If gridView.FormatConditions(i).Column Is Nothing Then Continue For
            FormatItemList.Items.Add(New ItemCondition(gridView.FormatConditions(i)))
        Next
        If FormatItemList.Items.Count > 0 Then
            ' Selecting the first item raises FormatItemList_SelectedIndexChanged, which loads
            ' that condition into the editor.
            FormatItemList.SelectedIndex = 0
        Else
            conditionsItem1.InitItem(Nothing)
        End If
    End Sub

    Private Sub SetRemoveEnabled()
        sbRemove.Enabled = (FormatItemList.SelectedIndex > -1)
    End Sub

    Private Sub FormatItemList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormatItemList.SelectedIndexChanged
        ' An item with a negative Index returns early. In that case neither the Remove button
        ' state nor the editor is updated.
        If FormatItemList.SelectedItem IsNot Nothing AndAlso CType(FormatItemList.SelectedItem, ItemCondition).Index < 0 Then Return
        SetRemoveEnabled()
        If FormatItemList.SelectedItem Is Nothing Then
            conditionsItem1.InitItem(Nothing)
            Return
        End If
        ' Index maps the list item back to its position in the view's FormatConditions.
        conditionsItem1.InitItem(gridView.FormatConditions(CType(FormatItemList.SelectedItem, ItemCondition).Index))
    End Sub


    Private Sub conditionsItem1_RefreshValues(ByVal sender As Object, ByVal e As EventArgs) Handles conditionsItem1.RefreshValues
        ' Redraws the list so an item's text follows edits made in conditionsItem1.
        FormatItemList.Refresh()
    End Sub

    Private Sub sbAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sbAdd.Click
        If gridView Is Nothing Then Return
        ' Batches the add and select so the list repaints once, at EndUpdate.
        FormatItemList.Items.BeginUpdate()
        Dim condition As New DevExpress.XtraGrid.StyleFormatCondition()
        ' The new condition starts bound to the column currently chosen in the drop-down.
        condition.Column = column
        gridView.FormatConditions.Add(condition)
        Dim newItem As New ItemCondition(condition)
        FormatItemList.Items.Add(newItem)
        FormatItemList.SelectedItem = newItem
        FormatItemList.Items.EndUpdate()
    End Sub

    Private Sub sbRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sbRemove.Click
        If gridView Is Nothing Then Return
        Dim currentItem As ItemCondition = TryCast(FormatItemList.SelectedItem, ItemCondition)
        If (currentItem Is Nothing) Then Return
        ' Removes the condition from the grid first, using the item's Index, and then removes its
        ' entry from the list.
        gridView.FormatConditions.RemoveAt(currentItem.Index)
        FormatItemList.Items.Remove(currentItem)
    End Sub

    Private Sub frmConditionsEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Validates the focused control so a pending edit is committed before the form closes.
        Me.Validate()
    End Sub

    Private Sub ConditionsEditor_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLoad.Click
        Dim fileNameGridFormatConditions As String

        Try
            Dim filter As String = "Log Parser Lizard grid format conditions (*.lplgfmtc)|*.lplgfmtc|All files (*.*)|*.*"
            fileNameGridFormatConditions = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowOpenFile(filter, 0, Nothing)
            If Not fileNameGridFormatConditions Is Nothing Then
                ' Only appearance data is read from the file. Column layout, data settings and
                ' visual options keep their current values.
                gridView.OptionsLayout.StoreAppearance = True
                gridView.OptionsLayout.Columns.StoreLayout = False
                gridView.OptionsLayout.StoreAllOptions = False
                gridView.OptionsLayout.StoreDataSettings = False
                gridView.OptionsLayout.StoreVisualOptions = False
                gridView.RestoreLayoutFromXml(fileNameGridFormatConditions)
                Dim indexFormatCondition As Integer = 0
                ' Each removal resets the scan to the start. The loop ends once a full pass finds
                ' no condition without a column.
                While indexFormatCondition < gridView.FormatConditions.Count
                    If gridView.FormatConditions(indexFormatCondition).Column Is Nothing Then
                        gridView.FormatConditions.RemoveAt(indexFormatCondition)
                        indexFormatCondition = 0
                    Else
                        indexFormatCondition += 1
                    End If
                End While
                ' Rebuilds both lists from the conditions that were just loaded.
                FillData()
            End If
        Catch ex As Exception
            ' Failures from the dialog or the XML restore are passed to the application's
            ' exception handler instead of escaping the click.
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Dim fileNameGridFormatConditions As String
        Try
            fileNameGridFormatConditions = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService).ShowSaveFile("", "Log Parser Lizard grid format conditions (*.lplgfmtc)|*.lplgfmtc|All files (*.*)|*.*", Nothing, 0)
            If Not fileNameGridFormatConditions Is Nothing Then
                ' Uses the same flags as the load, so the saved file holds only the appearance
                ' data that the load reads back.
                gridView.OptionsLayout.StoreAppearance = True
                gridView.OptionsLayout.Columns.StoreLayout = False
                gridView.OptionsLayout.StoreAllOptions = False
                gridView.OptionsLayout.StoreDataSettings = False
                gridView.OptionsLayout.StoreVisualOptions = False
                gridView.SaveLayoutToXml(fileNameGridFormatConditions)
            End If
        Catch ex As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub ddlColumns_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlColumns.SelectedIndexChanged
        ' This changes only the column used for new conditions and the title. The condition list
        ' is not refiltered.
        column = DirectCast(ddlColumns.SelectedItem, DevExpress.XtraGrid.Columns.GridColumn)
        Me.Text = String.Format("Conditional formatting for the column [{0}]", column.GetTextCaption())
    End Sub
End Class
