Imports DevExpress.XtraGrid

''' <summary>Edits one format condition of a grid view: its kind, values, whole-row flag and colours.</summary>
Public Class ConditionsItem
    Inherits UserControl

    Public Event RefreshValues(sender As Object, e As EventArgs)

    ''' <summary>
    ''' The condition being edited. Store and PickColor write into it directly, with no copy to
    ''' apply or cancel.
    ''' </summary>
    Private condition As StyleFormatCondition
    ''' <summary>
    ''' True while InitItem fills the controls, whose change events would otherwise call Store with
    ''' half-loaded values.
    ''' </summary>
    Private loading As Boolean
    Private ReadOnly cboCondition As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtValue1 As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly txtValue2 As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly chkApplyToRow As New CheckBox With {.Dock = DockStyle.Top, .Text = "Apply to the whole row"}
    Private ReadOnly btnBackColor As New Button With {.Dock = DockStyle.Top, .Text = "Back color..."}
    Private ReadOnly btnForeColor As New Button With {.Dock = DockStyle.Top, .Text = "Fore color..."}

    Public Sub New()
        ' The list holds the enum names, so Store can parse the selection back.
        cboCondition.Items.AddRange([Enum].GetNames(GetType(FormatConditionEnum)))
        ' Listed bottom to top. Dock Top places the last control in the collection first, so
        ' cboCondition ends up at the top.
        Controls.AddRange({btnForeColor, btnBackColor, chkApplyToRow, txtValue2, txtValue1, cboCondition})
        ' Every edit writes all four values back, not only the one that changed.
        AddHandler cboCondition.SelectedIndexChanged, Sub() Store()
        AddHandler txtValue1.TextChanged, Sub() Store()
        AddHandler txtValue2.TextChanged, Sub() Store()
        AddHandler chkApplyToRow.CheckedChanged, Sub() Store()
        AddHandler btnBackColor.Click, Sub() PickColor(True)
        AddHandler btnForeColor.Click, Sub() PickColor(False)
    End Sub

    ''' <summary>Shows the condition to edit; Nothing disables the editor.</summary>
    Public Sub InitItem(item As StyleFormatCondition)
        condition = item
        Enabled = item IsNot Nothing
        If item Is Nothing Then Return
        loading = True
        cboCondition.SelectedItem = item.Condition.ToString()
        ' Convert.ToString turns a Nothing value into an empty string.
        txtValue1.Text = Convert.ToString(item.Value1)
        txtValue2.Text = Convert.ToString(item.Value2)
        chkApplyToRow.Checked = item.ApplyToRow
        loading = False
    End Sub

    Private Sub Store()
        If loading OrElse condition Is Nothing Then Return
        ' With no selection, the condition keeps its kind.
        If cboCondition.SelectedItem IsNot Nothing Then condition.Condition = CType([Enum].Parse(GetType(FormatConditionEnum), cboCondition.SelectedItem), FormatConditionEnum)
        ' Values are stored as the typed text, so a value loaded as a number comes back as its
        ' string.
        condition.Value1 = txtValue1.Text
        condition.Value2 = txtValue2.Text
        condition.ApplyToRow = chkApplyToRow.Checked
        ' Listeners hear of each change as it is made, once per keystroke in the value boxes.
        RaiseEvent RefreshValues(Me, EventArgs.Empty)
    End Sub

    Private Sub PickColor(back As Boolean)
        If condition Is Nothing Then Return
        Using dlg As New ColorDialog
            ' Cancelling changes nothing and raises no event.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            If back Then condition.Appearance.BackColor = dlg.Color Else condition.Appearance.ForeColor = dlg.Color
        End Using
        RaiseEvent RefreshValues(Me, EventArgs.Empty)
    End Sub
End Class

''' <summary>A format condition as listed in the conditions editor.</summary>
Public Class ItemCondition
    Public Sub New(condition As StyleFormatCondition)
        Me.Condition = condition
    End Sub

    Public ReadOnly Property Condition As StyleFormatCondition

    ''' <summary>The condition's position in its view's FormatConditions, or -1.</summary>
    Public ReadOnly Property Index As Integer
        Get
            ' Gives -1 when the condition has no column or its view is not a ColumnView.
            Dim view = TryCast(Condition.Column?.View, DevExpress.XtraGrid.Views.Base.ColumnView)
            Return If(view Is Nothing, -1, view.FormatConditions.IndexOf(Condition))
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' A condition without a column gives text that starts with a space.
        Return $"{Condition.Column?.FieldName} {Condition.Condition} {Condition.Value1}"
    End Function
End Class
