' Hosts a dashboard viewer whose ribbon buttons run named commands and whose data-area context
' menu opens grids of underlying data. A ribbon click runs inside the working indicator, and the
' button's Tag, or its Caption when the Tag is empty, picks a branch in ExecuteCommand. Layout
' load and save go through the common dialogs service and the dashboard's XML methods. On load the
' form selects its own ribbon page in the main form, and the context menu items pass their data to
' OpenUnderlayingDataForm.
Imports DevExpress.DashboardCommon
Imports DevExpress.XtraBars.Ribbon
Imports AlreLor.Extensions
Imports AlreLor.Services.UI
Imports AlreLor.WinForms

Public Class frmDashboardView

   ''' <summary>
   ''' Being an Async Sub event handler, nothing awaits it, so every exception must be caught here;
   ''' a TargetInvocationException is unwrapped so the handler reports the inner exception instead
   ''' of the wrapper.
   ''' </summary>
   Private Async Sub RibbonControl1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RibbonControl1.ItemClick

      Try
         Await WorkingIndicator.Current.Execute(Me,
                                                True,
                                                Sub()
                                                   ' Clicks on any item that is not a BarButtonItem are
                                                   ' ignored, so only buttons map to commands.
                                                   If Not TypeOf e.Item Is DevExpress.XtraBars.BarButtonItem Then
                                                      Exit Sub
                                                   End If

                                                   ' Tag wins over Caption, so a button's label can
                                                   ' differ from its command; for example, Tag Nothing
                                                   ' with Caption "Refresh" runs the Refresh branch.
                                                   ExecuteCommand(If(String.IsNullOrEmpty(e.Item.Tag?.ToString),
                                                                     e.Item.Caption,
                                                                     e.Item.Tag.ToString
                                                                     ))
                                                End Sub,
                                                True)

      Catch ex As Reflection.TargetInvocationException
         GlobalAppProperties.ExceptionHandler.HandleAppException(ex.InnerException)
      Catch ex As Exception
         GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
      End Try

   End Sub


   Private Sub ExecuteCommand(cmd As String)
      ' Exceptions collected by the global stack service are cleared before each command; the
      ' null-conditional skips this when no service is set.
      AlreLor.Services.GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()

      ' Commands are matched by whole string, and a string with no matching Case does nothing.
      Select Case cmd

         Case "About"
            Dim frm = New frmAbout
            HelpersUI.ShowDialog(frm)

         Case "Load Dashboard Layout"
            LoadDashboardProperties()

         Case "Save Dashboard Layout"
            SaveDashboardProperties()

         Case "Copy Dashboard Image To Clipboard"
            ucDashboardViewerEx.CopyDashboardToClipboard()

         Case "Save Dashboard Image"
            ucDashboardViewerEx.ExportImage("", True)

         Case "Save Dashboard Document"
            ' Invalid file name characters are replaced with spaces before the string is used as
            ' the document name.
            ucDashboardViewerEx.ExportDocument("".ReplaceAll(IO.Path.GetInvalidFileNameChars(), " "), True)

         Case "Run Designer"
            ucDashboardViewerEx.RunDesigner()

         Case "Refresh"
            ucDashboardViewerEx.ReloadData()

         Case "New Dashboard"
            ' The dashboard is reset only after confirmation, and the designer opens at once on
            ' the empty dashboard.
            If GlobalAppProperties.MessageBoxes.ShowConfirm("Are you sure you want to create new dashboard?", "") Then
               ucDashboardViewerEx.ResetDashboard()
               ucDashboardViewerEx.RunDesigner()
            End If

         Case "Print"
            ucDashboardViewerEx.ShowRibbonPrintPreview()

      End Select
   End Sub

   Private Sub LoadDashboardProperties()
      Dim commonDlgService = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)
      Dim filePath = commonDlgService.ShowOpenFile("LPL Dashboard Properties File (*.LplDashboardProps)|*.LplDashboardProps|All files (*.*)|*.*", 0, Nothing)

      ' A Nothing path leaves the current dashboard unchanged.
      If filePath Is Nothing Then Exit Sub

      ' Status text is set before the XML load so it shows while the file is read.
      GlobalProperties.AppForms.StatusBarText = "Loading file..."
      ucDashboardViewerEx.Dashboard.LoadFromXml(filePath)
   End Sub

   Private Sub SaveDashboardProperties()
      Dim commonDlgService = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)
      Dim filePath = commonDlgService.ShowSaveFile("LPL Dashboard",
                                                           "LPL Dashboard Properties File (*.LplDashboardProps)|*.LplDashboardProps|All files (*.*)|*.*",
                                                           Nothing,
                                                           0)

      ' As with loading, a Nothing path skips the save.
      If filePath Is Nothing Then Exit Sub

      GlobalProperties.AppForms.StatusBarText = "Saving file..."
      ucDashboardViewerEx.Dashboard.SaveToXml(filePath)
   End Sub

   Private Sub frmDashboardView_Load(sender As Object, e As EventArgs) Handles Me.Load
      Dim selPageText = Me.pageDashboardView.Text

      ' The page is looked up by this form's page text, first in the main ribbon's own pages and
      ' then in its merged pages; when there is no main form, the null-conditional chain makes
      ' this a no-op.
      GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.SelectPage(
          If(GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.Pages.GetPageByText(selPageText),
             GlobalAppProperties.AppForms?.AppMainForm?.RibbonControl1.MergedPages.GetPageByText(selPageText)))

   End Sub

   Private Sub ucDashboardViewerEx_PopupMenuShowing(sender As Object, e As DevExpress.DashboardWin.DashboardPopupMenuShowingEventArgs) Handles ucDashboardViewerEx.PopupMenuShowing
      ' Menu items are added only when the menu opens over an item's data area.
      If e.DashboardArea = DevExpress.DashboardWin.DashboardArea.DashboardItemData Then
         Dim item As New DevExpress.XtraBars.BarButtonItem()
         item.Caption = "Show underlying data for the Item"
         ' The first item asks the viewer for the whole item's data by name, while the second uses
         ' e.GetUnderlyingData for the clicked value; each lambda catches its own errors because
         ' it runs outside the ribbon handler's Try.
         AddHandler item.ItemClick, Sub(s As Object, e1 As DevExpress.XtraBars.ItemClickEventArgs)
                                       Try
                                          OpenUnderlayingDataForm(e.DashboardItemName, ucDashboardViewerEx.GetUnderlyingData(e.DashboardItemName))
                                       Catch ex As Exception
                                          GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
                                       End Try
                                    End Sub
         ' BeginGroup puts a separator above the pair of added items.
         e.Menu.AddItem(item).BeginGroup = True

         item = New DevExpress.XtraBars.BarButtonItem()
         item.Caption = "Show underlying data for the Value"
         AddHandler item.ItemClick, Sub(s As Object, e1 As DevExpress.XtraBars.ItemClickEventArgs)
                                       Try
                                          OpenUnderlayingDataForm(String.Format("value in {0}", e.DashboardItemName), e.GetUnderlyingData())
                                       Catch ex As Exception
                                          GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
                                       End Try
                                    End Sub
         e.Menu.AddItem(item)

      End If
   End Sub


   Private Sub OpenUnderlayingDataForm(dashboardItemName As String, dashboardUnderlyingDataSet As DashboardUnderlyingDataSet)
      ' Both a Nothing set and zero rows show an info message naming the item and dashboard title
      ' instead of opening a form.
      If dashboardUnderlyingDataSet Is Nothing OrElse dashboardUnderlyingDataSet.RowCount <= 0 Then
         GlobalAppProperties.MessageBoxes.ShowInfo(String.Format("There is no underlying data selected item: '{0}' [{1}]", dashboardItemName, ucDashboardViewerEx.Dashboard.Title.Text), "")
         Exit Sub
      End If

      Dim frmDataView = New frmDataView
      ' The item name and the dashboard title are each cut to 15 characters for the window
      ' caption.
      frmDataView.Text = $"Data for {dashboardItemName.TruncateForDisplay(15, True)} [{ucDashboardViewerEx.Dashboard.Title.Text.TruncateForDisplay(15, True)}]"
      frmDataView.DataSource = dashboardUnderlyingDataSet


      GlobalAppProperties.AppForms.OpenForm(frmDataView, True)
   End Sub

End Class
