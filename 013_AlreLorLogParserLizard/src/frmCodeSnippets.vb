' Edits a working copy of the shared code-snippet DataSet in a master-detail grid and writes it
' back only when the user saves. LoadData copies LogParserConstants.Current.CodeSnippets, binds
' its first table to the grid and hooks row events on the first two tables. Any cell, row or
' new-row change marks the form dirty by adding an asterisk to its caption. OK validates, confirms
' and saves; closing with unsaved changes asks whether to save, and Cancel in that prompt keeps
' the form open.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports AlreLor.WinForms
Imports AlreLor.WinForms.XtraGridHelpers


Public Class frmCodeSnippets

    Dim m_dsCodeSnippets As DataSet
    ''' <summary>
    ''' Declared WithEvents so the row handlers below fire for it; LoadData leaves it Nothing when
    ''' the copied set has too few tables.
    ''' </summary>
    Private WithEvents m_dtTableGroops As DataTable
    Private WithEvents m_dtTableSnippets As DataTable


    ''' <summary>
    ''' The dirty flag lives in the caption: a trailing "*" means modified, so "Snippets" set to
    ''' True becomes "Snippets*", and setting True again leaves it unchanged.
    ''' </summary>
    Public Property DataModified As Boolean
        Get
            Return Me.Text.EndsWith("*")
        End Get
        Set(value As Boolean)
            If Me.Text.EndsWith("*") Then
                If Not value Then
                    ' TrimEnd strips every trailing asterisk, not only one.
                    Me.Text = Me.Text.TrimEnd("*"c)
                End If
            Else
                If value Then
                    Me.Text = Me.Text & "*"
                End If
            End If
        End Set
    End Property


    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' on load

        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
        btnOk.Image = SkinHelpers.Instance.GetCommonImage16x16(SkinHelpers.CommonImages.BtnAccept)
        btnCancel.Image = SkinHelpers.Instance.GetCommonImage16x16(SkinHelpers.CommonImages.BtnCancel)

        XtraGridHelpers.HelperFunctions.SetGridForEditing(GridView1)

        LoadData()

    End Sub

    ''' <summary>
    ''' This also runs after the OK and Cancel buttons call Close, so it prompts only when
    ''' DataModified is still set.
    ''' </summary>
    Private Sub frmLogReportCommand_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' check if form should close

        If DataModified Then
            Dim ret = DevExpress.XtraEditors.XtraMessageBox.Show(Me, "Do you want to save the current changes?", "Closing window", MessageBoxButtons.YesNoCancel)
            If ret = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Return
            End If

            If ret = Windows.Forms.DialogResult.Yes Then
                ' Yes saves here without calling ValidateData, unlike the OK path.
                SaveData()
            End If
        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' save form

        Try
            If Not ValidateData() Then
                GlobalAppProperties.MessageBoxes.ShowWarning("There is a problem with some of the data you entered. Please correct it and try again.", "")
            Else
                If GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to save the current changes?" & vbCrLf & vbCrLf & "Note: You must close query windows after saving for changes to take effect.", "") Then
                    SaveData()
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    ' Clearing the flag before Close keeps FormClosing from asking about the save
                    ' a second time.
                    Me.DataModified = False
                    Me.Close()
                End If
            End If

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' close form

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        ' on data changed
        Me.DataModified = True
    End Sub

    ''' <summary>
    ''' One handler covers changes and deletions in both tables, so any edit made through either
    ''' grid level marks the form dirty.
    ''' </summary>
    Private Sub m_dtGroups_RowChanged(sender As Object, e As DataRowChangeEventArgs) Handles m_dtTableGroops.RowChanged, m_dtTableGroops.RowDeleted, m_dtTableSnippets.RowChanged, m_dtTableSnippets.RowDeleted
        ' on data changed
        Me.DataModified = True
    End Sub

    Private Sub m_dtGroups_TableNewRow(sender As Object, e As DataTableNewRowEventArgs) Handles m_dtTableGroops.TableNewRow, m_dtTableSnippets.TableNewRow
        Me.DataModified = True
    End Sub


    Private Sub GridView1_MasterRowExpanded(sender As Object, e As DevExpress.XtraGrid.Views.Grid.CustomMasterRowEventArgs) Handles GridView1.MasterRowExpanded
        Dim view As GridView = CType(sender, GridView)
        ' The detail view is created on expansion, so its columns are hidden and sized here rather
        ' than in LoadData, using the same underscore rule as the master view.
        Dim detailView As GridView = CType(view.GetDetailView(e.RowHandle, e.RelationIndex), GridView)
        For Each col As GridColumn In detailView.Columns
            If col.FieldName.StartsWith("_") Then col.Visible = False
        Next
        detailView.BestFitColumns()
        ' The last visible column stretches to take up the remaining grid width.
        detailView.AutoFillColumn = detailView.Columns.Last(Function(c) c.Visible)
        XtraGridHelpers.HelperFunctions.FormatColumns(detailView, True)
    End Sub

    Private Sub GridView1_MasterRowExpanding(sender As Object, e As MasterRowCanExpandEventArgs) Handles GridView1.MasterRowExpanding
        ' Every master row may expand.
        e.Allow = True
    End Sub


    Sub LoadData()

        ' load defaults

        GridView1.OptionsFind.AllowFindPanel = False
        GridView1.OptionsFilter.AllowFilterEditor = False

        ' Working on a copy leaves the shared set untouched until SaveData, and AcceptChanges
        ' makes the copy start with no pending row changes.
        m_dsCodeSnippets = LogParserConstants.Current.CodeSnippets.Copy
        m_dsCodeSnippets.AcceptChanges()

        If m_dsCodeSnippets.Tables.Count > 0 Then
            m_dtTableGroops = m_dsCodeSnippets.Tables(0)
        End If
        If m_dsCodeSnippets.Tables.Count > 1 Then
            m_dtTableSnippets = m_dsCodeSnippets.Tables(1)
        End If

        Me.grd.DataSource = m_dtTableGroops

        ' hide hidden columns
        For Each col As GridColumn In GridView1.Columns
            If col.FieldName.StartsWith("_") Then col.Visible = False
        Next
        XtraGridHelpers.HelperFunctions.FormatColumns(GridView1, True)

        GridView1.OptionsCustomization.AllowGroup = True
        GridView1.OptionsView.ShowGroupPanel = False

        ' In the master view the fill column is set before BestFitColumns, whereas the detail view
        ' sizes its columns first.
        GridView1.AutoFillColumn = GridView1.Columns.Last(Function(c) c.Visible)
        GridView1.BestFitColumns()

    End Sub

    Private Function ValidateData() As Boolean
        ' return false if data is not valid

        Dim result = True
        ' Only existing error marks are cleared, so the function currently always returns True.
        LplHelpers.ClearAllErrors(Me, Me.errProvider)
        Return result
    End Function

    Private Sub SaveData()
        ' Storing a further copy keeps later edits on this form from reaching the shared set
        ' without another save.
        LogParserConstants.Current.CodeSnippets = m_dsCodeSnippets.Copy
        LogParserConstants.Current.SaveCodeSnippets()
    End Sub


End Class
