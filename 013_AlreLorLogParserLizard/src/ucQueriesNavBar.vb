' Shows the query set as an accordion, with groups at the top level and queries beneath them, and
' adds a ribbon toolbar for group commands. Group and query elements keep their GUID as 32-digit
' "N" text in Tag, and LoadQueries also uses that text as the element Name. Clicks, drags and
' toolbar commands parse that text back into GUIDs and pass it to QueriesUIHelpers. LoadQueries
' rebuilds every element from the main form's query set. The MouseClick handler records the button
' in a flag, and ElementClick reads that flag and then clears it.
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraBars.Docking
Imports AlreLor.LogParserLizard.DataLayer

Public Class ucQueriesNavBar

#Region "Private functions"
    ''' <summary>
    ''' Set to True by MouseClick only when the right button hits an element, and reset after every
    ''' ElementClick.
    ''' </summary>
    Private m_IsRightButton As Boolean = False

    Private Sub ucQueriesNavBar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CreateRibbon()
    End Sub

    Private Sub nbarQueries_ElementClick(sender As Object, e As ElementClickEventArgs) Handles nbarQueries.ElementClick
        Try

            ' Groups and queries both store their GUID in Tag, so one parse serves both levels; a
            ' bad or missing Tag goes to the exception handler.
            Dim ElmQueryId As Guid = New Guid(e.Element.Tag.ToString())

            If m_IsRightButton Then
                Dim ContextMenu As DevExpress.Utils.Menu.DXPopupMenu
                ' Level 0 elements are groups, and deeper levels are queries, so the level decides
                ' which context menu is built.
                If e.Element.Level = 0 Then
                    ContextMenu = QueriesUIHelpers.CreateContextMenuGroup(ElmQueryId)
                Else
                    ContextMenu = QueriesUIHelpers.CreateContextMenuForQuery(ElmQueryId)
                End If
                Dim sMnM As DevExpress.Utils.Menu.SkinMenuManager = New DevExpress.Utils.Menu.SkinMenuManager(DevExpress.LookAndFeel.UserLookAndFeel.Default)
                sMnM.ShowPopupMenu(ContextMenu, nbarQueries, nbarQueries.PointToClient(Control.MousePosition))
                e.Handled = True
            Else
                'Open the query if lower level item is selected
                If e.Element.Level > 0 Then
                    QueriesUIHelpers.OpenQueries(New Guid() {ElmQueryId})
                End If
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
        ' The flag is reset outside the Try, so even a failed click leaves the next click treated
        ' as left-button.
        m_IsRightButton = False
    End Sub

    Private Sub nbarQueries_MouseClick(sender As Object, e As MouseEventArgs) Handles nbarQueries.MouseClick
        Try
            ' Cleared first, so a click that misses every element, or that fails during hit
            ' testing, counts as left-button.
            m_IsRightButton = False
            Dim hitInfo As AccordionControlHitInfo = nbarQueries.CalcHitInfo(e.Location)
            If Not hitInfo.IsInElement Then Return

            If e.Button = Windows.Forms.MouseButtons.Right Then
                m_IsRightButton = True
            End If
        Catch
        End Try
    End Sub

    Private Sub nbarQueries_ElementDragOver(sender As Object, e As AccordionElementDragOverEventArgs) Handles nbarQueries.ElementDragOver
        ' Only a query dropped onto a different group is accepted; a missing owner, a dragged
        ' group, a non-group target, the element itself or its current group are all refused.
        If e.TargetOwner Is Nothing Then
            e.CanDrop = False
            Return
        End If

        If e.Element.[Style] = ElementStyle.Group Then
            e.CanDrop = False
            Return
        End If
        Dim targetGroup As AccordionControlElement = TryCast(e.TargetOwner, AccordionControlElement)
        ' The empty Else leaves CanDrop as the control set it.
        If targetGroup Is Nothing OrElse e.Element Is targetGroup OrElse e.Element.OwnerElement Is targetGroup OrElse targetGroup.[Style] <> ElementStyle.Group Then
            e.CanDrop = False
        Else

        End If
    End Sub

    Private Sub nbarQueries_EndElementDragging(sender As Object, e As EndAccordionElementDraggingEventArgs) Handles nbarQueries.EndElementDragging
        If e.TargetOwner Is Nothing Then
            e.Cancel = True
            Return
        End If

        If e.Element.[Style] = ElementStyle.Group Then
            e.Cancel = True
            Return
        End If
        Dim targetGroup As AccordionControlElement = TryCast(e.TargetOwner, AccordionControlElement)
        ' The same rules as DragOver are checked again at drop time, before the user is asked to
        ' confirm.
        If targetGroup Is Nothing OrElse e.Element Is targetGroup OrElse e.Element.OwnerElement Is targetGroup OrElse targetGroup.[Style] <> ElementStyle.Group Then
            e.Cancel = True
        Else
            Dim _msg = $"Are you sure you want to move query {e.Element.Text} to group {e.TargetOwner.Text}"
            Dim doIt = GlobalAppProperties.MessageBoxes.ShowConfirm(_msg, "")
            If doIt Then
                ' The query's GUID and the target group's GUID both come from Tag text; declining
                ' the prompt cancels the drop, so the element stays where it was.
                QueriesUIHelpers.MoveSelectedQueries(New Guid() {New Guid(e.Element.Tag.ToString())}, New Guid(e.TargetOwner.Tag.ToString()))
            Else
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

#Region "Ribbon toolbar"
    Private Sub ExecuteCommand(cmd As String, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Clears any collected exceptions before each command runs; the ?. skips this when no
        ' service is set.
        AlreLor.Services.GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()

        Select Case cmd
            Case "Properties"
                AlreLor.WinForms.GlobalProperties.AppForms.PropertiesObject = Me.nbarQueries
                Return

            Case "Reload"
                ' Guid.Empty asks LoadQueries to keep the currently active group rather than force
                ' one.
                LoadQueries(Guid.Empty)
                Return

            Case "Add Group"
                Dim dlg As New AlreLor.WinForms.InputBoxDialog("Please enter a group name", "New group")
                dlg.txtInput.Text = "New group"

                If WinForms.HelpersUI.ShowDialog(dlg) = DialogResult.OK Then
                    ' A blank or whitespace-only name ends the command without adding a group.
                    If dlg.txtInput.Text.Trim() = "" Then Return
                    Dim GroupId As Guid = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.AddGroup(dlg.txtInput.Text.Trim())
                    ' Reloading with the new group's id makes it the active, expanded group.
                    LoadQueries(GroupId)
                End If
                Return

            Case "Rename Group"

                Dim grpId As Guid = Guid.Empty
                ' With no active group, Guid.Empty is what RenameGroup receives.
                If nbarQueries.ActiveGroup IsNot Nothing Then grpId = New Guid(nbarQueries.ActiveGroup.Tag.ToString())
                QueriesUIHelpers.RenameGroup(grpId)
                Return

            Case "Delete Group"
                Dim grpId As Guid = Guid.Empty
                If nbarQueries.ActiveGroup IsNot Nothing Then grpId = New Guid(nbarQueries.ActiveGroup.Tag.ToString())
                QueriesUIHelpers.DeleteGroup(grpId)
                Return

            Case "Open File"
                GlobalAppProperties.AppForms?.AppMainForm?.OpenFile()
                Return

            Case "Open query set"
                DirectCast(GlobalAppProperties.AppForms.MainForm, frmMain).OpenQuerySet()
                Return
        End Select

        ' An unmatched command throws only under a debugger; otherwise it is ignored silently.
        If Debugger.IsAttached Then Throw New NotImplementedException("Cant find tool-bar command: " & cmd)
    End Sub

    Private Sub CreateRibbon()
        If Me.DesignMode Then Return
        ' These names must stay in step with the Case labels in ExecuteCommand, or a click falls
        ' through to the end of that method.
        Dim cmds As String() = {"Reload", "", "Add Group|Add", "Rename Group|Rename", "Delete Group|Delete", "", "Open query set|Open"}

        If Debugger.IsAttached Then
            ' ToList makes a new list, and ToArray replaces cmds, so Properties is added only when
            ' a debugger is attached.
            With cmds.ToList
                .Add("")
                .Add("Properties")
                cmds = .ToArray
            End With
        End If

        WinForms.RibbonMenuHelpers.CreateRibbon(Me, cmds, AddressOf ExecuteCommand, Nothing)
    End Sub

#End Region

    Public Sub LoadQueries(SelectGrpId As Guid)
        Try

            ' Returning before the accordion is cleared keeps the current elements when SQL
            ' loading is set but no connection string exists.
            If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.LoadFromSQL = True AndAlso MyAppSettings.SqlDbConnectionString = "" Then
                GlobalAppProperties.MessageBoxes.ShowError("Please set database connection string in Settings dialog box", "")
                Return
            End If

            AlreLor.WinForms.GlobalProperties.AppForms.StatusBarText = "Please wait while loading the query set..."

            Dim GrpActive As String = ""

            If nbarQueries.ActiveGroup IsNot Nothing Then GrpActive = nbarQueries.ActiveGroup.Tag.ToString()
            ' A non-empty SelectGrpId wins over the active group; both are "N" text matching
            ' element Names.
            If Not SelectGrpId.Equals(Guid.Empty) Then GrpActive = SelectGrpId.ToString("N")

            Dim grp As AccordionControlElement
            Dim itm As AccordionControlElement

            Try

                ' BeginUpdate is paired with EndUpdate in Finally, so the control repaints even
                ' when loading throws.
                nbarQueries.BeginUpdate()
                nbarQueries.Elements.Clear()

                GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.LoadSet()
                Dim qrs As LplQuries = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries
                Dim grps As LplQueryGroups = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups

                ' For each group, the query list is rewound and scanned in full, and only queries
                ' whose group GUID matches are added. Three groups and ten queries make thirty
                ' comparisons, and a query whose group matches no group is never shown.
                grps.Rewind()

                While Not grps.EOF

                    grp = nbarQueries.AddGroup
                    grp.Text = grps.fld_QueryGroupName
                    grp.Tag = grps.fld_QueryGroupGUID.ToString("N")
                    grp.Name = grps.fld_QueryGroupGUID.ToString("N")
                    grp.Image = GlobalAppProperties.GlobalImages.GetImage16x16("content")
                    grp.Expanded = False

                    qrs.Rewind()
                    While Not qrs.EOF
                        itm = Nothing
                        Try
                            If qrs.fld_QueryGroupGUID = grps.fld_QueryGroupGUID Then
                                itm = nbarQueries.AddItem()
                                ' The item stays disabled until every property is set; if any step
                                ' throws, it remains disabled, shows the error as its hint, and
                                ' loading goes on.
                                itm.Enabled = False
                                grp.Elements.Add(itm)

                                itm.Name = qrs.fld_QueryGUID.ToString("N")
                                itm.Text = qrs.fld_QueryName
                                itm.Image = GlobalAppProperties.GlobalImages.GetImage16x16("EditDataSource")
                                itm.ContextButtons.Add(New DevExpress.Utils.CheckContextButton() With {.Checked = False})
                                itm.Tag = qrs.fld_QueryGUID.ToString("N")
                                itm.Hint = "Input Format: " & qrs.QueryInputFormat
                                itm.Hint &= vbNewLine & "Output Format: " & qrs.QueryOutputFormat
                                itm.Hint &= vbNewLine & $"{qrs.MetaData.AdvancedProperties.ToString()}"
                                If qrs.sfld_Description.Trim() <> "" Then
                                    itm.Hint &= vbNewLine & "Description: " & qrs.sfld_Description
                                End If
                                itm.Enabled = True
                            End If
                        Catch ex As Exception
                            If itm IsNot Nothing Then itm.Hint = $"Error loading query {qrs.fld_QueryName} with id {qrs.fld_QueryGUID} from the query set. Other queries will be loaded fine. Details: " & ex.Message
                        End Try

                        ' MoveNext sits outside the inner Try, so a failing query cannot stall the
                        ' loop.
                        qrs.MoveNext()
                    End While

                    grps.MoveNext()
                End While

                ' The group is looked up by Name; if it no longer exists, no group is made active.
                If Me.nbarQueries.Elements(GrpActive) IsNot Nothing Then
                    nbarQueries.ActiveGroup = Me.nbarQueries.Elements(GrpActive)
                    nbarQueries.ActiveGroup.Expanded = True
                End If

                ' The queries panel is made visible again after a load if it was hidden.
                If GlobalAppProperties.AppForms?.AppMainForm?.pnlQueries.Visibility = DockVisibility.Hidden Then
                    GlobalAppProperties.AppForms.AppMainForm.pnlQueries.Visibility = DockVisibility.Visible
                End If

            Finally
                nbarQueries.EndUpdate()
                nbarQueries.Update()
                nbarQueries.Invalidate()
            End Try

            ' The all-queries form reloads only while it is visible.
            If GlobalAppProperties.AppForms.frmAllQueries.Visible Then GlobalAppProperties.AppForms.frmAllQueries.LoadData()

        Catch ex As Exception
            ' Load failures are reported as warnings, not as application exceptions.
            GlobalAppProperties.ExceptionHandler.HandleWarningException(ex)
        End Try

    End Sub
End Class
