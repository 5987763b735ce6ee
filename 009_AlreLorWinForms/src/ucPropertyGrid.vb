' Hosts a vertical property grid whose SelectedObject is forwarded to the inner grid. Whenever the
' data source changes, a PropertyGridHelpers instance applies setup that depends on the selected
' object's exact type name. While a debugger is attached, the row context menu gains an item that
' records the row's dotted caption path. Clicking it copies the accumulated list of ".Add(...)"
' lines to the clipboard.
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.XtraTab
Imports DevExpress.XtraVerticalGrid
Imports AlreLor.WinForms.WinHelpers
Imports System.Drawing.Drawing2D
Imports System.Text
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Public Class ucPropertyGrid
   ''' <summary>
   ''' Created lazily on the first non-null selection and reused afterwards.
   ''' </summary>
   Private m_PropertyGridHelpers As PropertyGridHelpers = Nothing
   Public Property SelectedObject As Object
      Get
         Return grdProperties.SelectedObject
      End Get
      Set(value As Object)
         If grdProperties IsNot Nothing Then grdProperties.SelectedObject = value
      End Set
   End Property
   ''' <summary>
   ''' Grows across clicks for the control's lifetime, so each copy holds every path added so far.
   ''' </summary>
   Private propGridIgnoredPropertiesBuilder As StringBuilder = New StringBuilder()

   Private Sub grdProperties_DataSourceChanged(sender As Object, e As EventArgs) Handles grdProperties.DataSourceChanged
      If grdProperties Is Nothing OrElse grdProperties.SelectedObject Is Nothing Then Return
      If m_PropertyGridHelpers Is Nothing Then m_PropertyGridHelpers = New PropertyGridHelpers(grdProperties)
      ' Matching is on the exact full type name, so a subclass such as GridViewEx falls to Case
      ' Else and gets no setup.
      Select Case grdProperties.SelectedObject.GetType.FullName
         Case "DevExpress.XtraGrid.Views.Grid.GridView"
            m_PropertyGridHelpers.SetGridViewPropertiesObject()
         Case "DevExpress.XtraGrid.Columns.GridColumn"
            m_PropertyGridHelpers.SetGridCoulumnPropertiesObject()
         Case "DevExpress.XtraCharts.ChartControl"
            m_PropertyGridHelpers.SetChartControlPropertiesObject()
         Case "DevExpress.XtraPivotGrid.PivotGridControl"
            m_PropertyGridHelpers.SetPivotGridPropertiesObject()
         Case "DevExpress.XtraPivotGrid.PivotGridField"
            m_PropertyGridHelpers.SetPivotGridFieldPropertiesObject()
         Case "DevExpress.XtraTreeMap.TreeMapFlatDataAdapter"
            m_PropertyGridHelpers.SetTreeMapFlatDataAdapterPropertiesObject()
         Case Else
      End Select
   End Sub

   Private Sub grdProperties_PopupMenuShowing(sender As Object, e As DevExpress.XtraVerticalGrid.Events.PopupMenuShowingEventArgs) Handles grdProperties.PopupMenuShowing
      If Debugger.IsAttached Then
         Dim menuItem As New DevExpress.Utils.Menu.DXMenuItem("DEV ONLY: Add to ignore list", New EventHandler(AddressOf OnPropertyMenuClick))
         Dim row As DevExpress.XtraVerticalGrid.Rows.BaseRow = e.Row
         ' Captions are pushed from the clicked row up to the root and popped root first. For
         ' example, BackColor under Row under Appearance gives "Appearance.Row.BackColor".
         Dim stack As Stack = New Stack()
         While row IsNot Nothing
            stack.Push(row.Properties.Caption)
            row = row.ParentRow
         End While
         Dim firstTime As Boolean = True
         Dim stringBuilder As StringBuilder = New StringBuilder()
         While stack.Count > 0
            If Not firstTime Then stringBuilder.Append(".")
            stringBuilder.Append(stack.Pop())
            firstTime = False
         End While
         menuItem.Tag = stringBuilder.ToString()
         e.Menu.Items.Add(menuItem)
      End If
   End Sub

   ''' <summary>
   ''' Each click appends one quoted line and replaces the clipboard text with the whole accumulated
   ''' list.
   ''' </summary>
   Private Sub OnPropertyMenuClick(sender As Object, e As EventArgs)
      Dim menuItem As DevExpress.Utils.Menu.DXMenuItem = TryCast(sender, DevExpress.Utils.Menu.DXMenuItem)
      MsgBox("Add to ognore list: " & menuItem.Tag)
      propGridIgnoredPropertiesBuilder.Append(".Add(" & Chr(34) & menuItem.Tag & Chr(34) & ")" & vbNewLine)
      ClipboardThreadSafe.SetText(propGridIgnoredPropertiesBuilder.ToString)
   End Sub
End Class
