' Customizes a DevExpress grid so that string cells show their raw value, and so that its find
' panel is replaced by one with an extra "Set filter" button. GridViewEx supplies that panel by
' overriding CreateFindPanel. The panel's constructor lets the base build its layout first and
' then inserts the button next to the built-in find button. Clicking the button turns the typed
' search text into a permanent column filter on the view.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout.Customization
Imports DevExpress.XtraGrid.Views.Grid.Customization
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraToolbox
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.Layout

Public Class GridViewEx
   Inherits GridView

   'http://www.devexpress.com/Support/Center/Question/Details/T444858?returnUrl=%2fSupport%2fCenter%2fQuestions%3fquery%3dFindControl
   'https://www.devexpress.com/Support/Center/Question/Details/T374062?returnUrl=%2fSupport%2fCenter%2fQuestions%3fquery%3dFindControl

   Public Overrides Function GetRowCellDisplayText(ByVal rowHandle As Integer,
      ByVal column As GridColumn) As String
      If column.ColumnType Is GetType(String) Then
         Return MyBase.GetRowCellValue(rowHandle, column)?.ToString
      End If
      Return MyBase.GetRowCellDisplayText(rowHandle, column)
   End Function

   ''' <summary>
   ''' The grid calls this when it builds its find panel, so every find panel of this view is the
   ''' extended class below.
   ''' </summary>
   Protected Overrides Function CreateFindPanel(ByVal findPanelProperties As Object) As FindControl
      Return New GridControlFindPanelEx(Me, findPanelProperties)
   End Function

End Class

Public Class GridControlFindPanelEx
   Inherits FindControl

   Private myCustomButton As DevExpress.XtraEditors.SimpleButton

   ''' <summary>
   ''' The base constructor must run first because it creates layoutControl1, which the
   ''' customization then changes.
   ''' </summary>
   Public Sub New(ByVal view As DevExpress.XtraGrid.Views.Base.ColumnView, ByVal properties As Object)
      MyBase.New(view, properties)
      Me.CustomizeControl()
   End Sub

   Private Sub CustomizeControl()
      Me.CustomizeButtons()
      CustomizeEditor()
      CustomizeLayoutControl()
   End Sub

   ''' <summary>
   ''' Looks up a child control of the panel's layout by its control name. It is used to find
   ''' "btFind" as the anchor for the new button.
   ''' </summary>
   Private Function FindControl(ByVal controlName As String) As System.Windows.Forms.Control
      Return MyBase.layoutControl1.GetControlByName(controlName)
   End Function

   Private Sub CustomizeButtons()
   End Sub

   Private Sub CustomizeEditor()
   End Sub

   Private Sub be_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
      If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph Then
         Using frm = New System.Windows.Forms.Form
            frm.ShowDialog()
         End Using
      End If
   End Sub

   ''' <summary>
   ''' Inserts the button to the right of the find button's layout item. The item has a fixed 80x32
   ''' size and 6 units of padding, so it does not stretch with the panel.
   ''' </summary>
   Private Sub CustomizeLayoutControl()
      MyBase.layoutControl1.OptionsCustomizationForm.ShowPropertyGrid = True
      MyBase.layoutControl1.AllowCustomization = True
      myCustomButton = New DevExpress.XtraEditors.SimpleButton() With {
          .Text = "Set filter"
      }
      AddHandler myCustomButton.Click, New EventHandler(AddressOf MyCustomButton_Click)
      Dim myCustomItem As LayoutControlItem = MyBase.layoutControl1.AddItem("itmFilterBtn", myCustomButton, Me.layoutControl1.GetItemByControl(FindControl("btFind")), DevExpress.XtraLayout.Utils.InsertType.Right)
      myCustomItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
      myCustomItem.Name = "itmFilterBtn"
      myCustomItem.MaxSize = New System.Drawing.Size(80, 32)
      myCustomItem.MinSize = New System.Drawing.Size(80, 32)
      myCustomItem.Padding = New DevExpress.XtraLayout.Utils.Padding(6)
      myCustomItem.TrimClientAreaToControl = True
      myCustomItem.ParentName = "Root"
      myCustomItem.StartNewLine = False
      myCustomItem.ControlAlignment = System.Drawing.ContentAlignment.MiddleLeft
   End Sub

   ''' <summary>
   ''' Adds the find text to the view's existing filter as an OR of Contains over every column. For
   ''' example, with an existing filter "[Age] &gt; 3", the text O'Neil and columns Name and City,
   ''' the result is ([Age] &gt; 3) AND (Contains([Name], 'O''Neil') OR Contains([City],
   ''' 'O''Neil')), with line breaks around AND.
   ''' </summary>
   Private Sub MyCustomButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Try
         ' Exits when the view has no columns, which would otherwise leave an empty "()" group.
         If Not View?.Columns?.Count > 0 Then Exit Sub
         Dim str As New System.Text.StringBuilder
         If Not String.IsNullOrWhiteSpace(View.ActiveFilterString) Then
            str.Append("(")
            str.Append(View.ActiveFilterString)
            str.AppendLine(")")
            str.AppendLine(" AND ")
         End If
         str.Append("(")
         ' Single quotes are doubled so the text stays inside the quoted criteria literal.
         Dim strTXT As String = FindFilterText.Replace("'", "''")
         Dim first As Boolean = True 'just an ugly hack
         For Each col As GridColumn In View.Columns
            If first = False Then str.Append(" OR ")
            str.Append("Contains([")
            str.Append(col.FieldName)
            str.Append(String.Format("], '{0}')", strTXT))
            first = False
         Next
         str.AppendLine(")")
         View.ActiveFilterString = str.ToString
         ' Clears the find panel's own search, so rows are limited only by the filter just set.
         View.ApplyFindFilter("")
      Catch ex As Exception
         GlobalProperties.ExceptionHandler.HandleAppException(ex)
      End Try
   End Sub
End Class
