' Static helpers carry out query and group commands for a selection of query IDs: opening,
' running, cloning, moving and deleting queries, and renaming or deleting groups.
' CreateContextMenuForQuery and CreateContextMenuGroup build popup menus whose items keep the
' selected Guid array in Tag and all route clicks to ContextMenuItem_Click, which picks the action
' by the item's caption. Every change goes through the main form's QueriesSet: records are edited
' or marked deleted, then one SaveAllChanges call persists them and LoadQueries refreshes the
' query list. Several commands run inside WorkingIndicator.Current.Execute and block on Wait until
' the work finishes.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars.Navigation
Imports AlreLor.LogParserLizard.DataLayer
Imports AlreLor.WinForms

Public Class QueriesUIHelpers

    ''' <summary>
    ''' Opens an editor form for each ID in order, inside the working indicator; Wait makes the
    ''' caller block until every form has been opened.
    ''' </summary>
    Public Shared Sub OpenQueries(sel As Guid())
        WorkingIndicator.Current.Execute(Form.ActiveForm, True,
        Sub()
            ' The wait form is shown only for a multi-selection, so opening a single query shows
            ' just the working indicator.
            If sel.Length > 1 Then
                GlobalAppProperties.AppForms?.ShowWaitForm(Nothing, Nothing)
            End If
            For Each i As Guid In sel
                GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(i)
            Next
        End Sub, True).Wait()
    End Sub
    ''' <summary>
    ''' Runs every selected query with one shared RunQueryParameters object. With bWithProperties
    ''' the user edits that object in a dialog first, and cancelling it returns before any query
    ''' form is opened.
    ''' </summary>
    Public Shared Sub RunSelectedQueries(sel() As Guid, bWithProperties As Boolean, BatchPath As String)
        Dim frmp As frmRunQueryParameters
        Dim p As New RunQueryParameters()

        ' Without bWithProperties, p keeps the default values from its constructor.
        If bWithProperties Then
            frmp = New frmRunQueryParameters()
            ' A batch file path takes priority: the dialog then gets the file and not the selected
            ' IDs. BatchPath is passed by value, so clearing it changes only the local copy.
            If BatchPath <> "" Then
                frmp.SelectedFile = BatchPath
                BatchPath = ""
            Else
                frmp.SelectedIDs = New List(Of Guid)
                frmp.SelectedIDs.AddRange(sel)
            End If
            frmp.Parameters = p
            If HelpersUI.ShowDialog(frmp) = DialogResult.OK Then
                ' The dialog's Parameters replace p, so every query below runs with the values the
                ' user confirmed.
                p = frmp.Parameters
            Else
                Exit Sub
            End If

        End If
        If sel.Length > 1 Then
            GlobalAppProperties.AppForms?.ShowWaitForm(Nothing, Nothing)
        End If
        ' Each ID opens its query form, and the query starts at once with the same parameter
        ' object.
        For Each g As Guid In sel
            Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(g)
            frm.RunQuery(p)
        Next


    End Sub
    ''' <summary>
    ''' Unlike RunSelectedQueries, each query runs with its own stored RunParameters, so queries in
    ''' one selection can use different settings.
    ''' </summary>
    Public Shared Sub RunSelectedQueriesWithSavedParameters(sel() As Guid)
        WorkingIndicator.Current.Execute(Form.ActiveForm, True,
        Sub()
            If sel.Length > 1 Then
                GlobalAppProperties.AppForms?.ShowWaitForm(Nothing, Nothing)
            End If
            For Each g As Guid In sel
                Dim q As LplQuries = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.GetQueryRef(g)
                ' IDs that GetQueryRef cannot resolve are skipped, so no form is opened for them.
                If q IsNot Nothing Then
                    Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(g)
                    frm.RunQuery(q.RunParameters)
                End If
            Next

        End Sub, True).Wait()
    End Sub

    ''' <summary>
    ''' Asks for confirmation before the working indicator starts. Declining leaves every query
    ''' untouched.
    ''' </summary>
    Public Shared Sub DeleteSelectedQueries(sel() As Guid)
        If Not GlobalAppProperties.MessageBoxes.ShowConfirm($"Are you sure you want to permanently delete all selected queries?", "") Then Exit Sub
        WorkingIndicator.Current.Execute(Form.ActiveForm, True,
        Sub()
            If sel.Length > 1 Then
                GlobalAppProperties.AppForms?.ShowWaitForm(Nothing, Nothing)
            End If
            For Each g As Guid In sel
                Dim q As LplQuries = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.GetQueryRef(g)
                If q IsNot Nothing Then
                    ' Queries are only marked here; nothing is removed from storage until the
                    ' single SaveAllChanges call after the loop.
                    q.MarkAsDeleted()
                End If
            Next
            GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.SaveAllChanges()
            ' Guid.Empty is passed when the list is reloaded after a deletion.
            GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(Guid.Empty)
        End Sub, True).Wait()
    End Sub
    ''' <summary>
    ''' Reassigns every resolvable query in sel to groupId and saves them all in one call. IDs that
    ''' are not found are ignored.
    ''' </summary>
    Public Shared Sub MoveSelectedQueries(sel() As Guid, groupId As Guid)
        Try
            GlobalAppProperties.AppForms?.ShowWaitForm()
            For Each g As Guid In sel
                Dim q As LplQuries = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.GetQueryRef(g)
                If q IsNot Nothing Then
                    q.fld_QueryGroupGUID = groupId
                End If
            Next
            GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.SaveAllChanges()
            GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries()
        Finally
            GlobalAppProperties.AppForms?.CloseWaitForm()
        End Try
    End Sub
    ''' <summary>
    ''' Asks the user for a target group, preselecting the group that is active in the queries
    ''' navigation bar, then delegates to the two-argument overload.
    ''' </summary>
    Public Shared Sub MoveSelectedQueries(sel() As Guid)
        Dim frm As New frmSelectGroup
        ' When a query item is selected, its owner element is the group, so the group's Tag is
        ' tried first. When a group itself is selected, it has no such owner and its own Tag is
        ' used.
        Dim gid As String = GlobalAppProperties.MainForm.UcQueriesNavBar1.nbarQueries?.SelectedElement?.OwnerElement?.Tag?.ToString
        If String.IsNullOrEmpty(gid) Then
            gid = GlobalAppProperties.MainForm.UcQueriesNavBar1.nbarQueries?.SelectedElement?.Tag?.ToString
        End If

        If Not String.IsNullOrEmpty(gid) Then
            ' Tag text that is not a valid Guid throws here. The exception is swallowed, so the
            ' dialog simply opens without a preselected group.
            Try
                frm.SelectedGroupId = New Guid(gid)
            Catch ex As Exception

            End Try


        End If
        ' Cancelling the dialog moves nothing.
        If HelpersUI.ShowDialog(frm) <> DialogResult.OK Then Exit Sub
        MoveSelectedQueries(sel, frm.SelectedGroupId)
    End Sub

    ''' <summary>
    ''' Wraps one ID in a one-element array, so it gets the single-query menu.
    ''' </summary>
    Public Shared Function CreateContextMenuForQuery(QueryId As Guid) As DXPopupMenu
        Return CreateContextMenuForQuery(New Guid() {QueryId})
    End Function
    ''' <summary>
    ''' More than one ID gives the multi-selection menu; one ID, or an empty array, gives the
    ''' single-query menu. Every caption must match a Case label in ContextMenuItem_Click exactly,
    ''' or the click ends in NotImplementedException.
    ''' </summary>
    Public Shared Function CreateContextMenuForQuery(QueryIDs As Guid()) As DXPopupMenu
        Dim popup As New DXPopupMenu
        Dim mi As DXMenuItem
        ' The multi-selection menu has no rename item, because renaming works on one query only.
        If QueryIDs.Length > 1 Then
            mi = New DXMenuItem("Open Selected Queries")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("edit")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Open and Run Selected Queries")
            mi.Tag = QueryIDs
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("Next")
            popup.Items.Add(mi)
            mi = New DXMenuItem("Open Selected Queries as New (Create Clones)")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("copy")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Run Selected Queries with Saved Parameters")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("DoubleNext")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Run Selected Queries showing Parameters Form")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("DoubleLast")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Move Selected Queries")
            mi.Tag = QueryIDs
            ' BeginGroup draws a separator above this item, setting the move and delete commands
            ' apart from the open and run commands.
            mi.BeginGroup = True
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("Separator")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Delete Selected Queries")
            mi.Tag = QueryIDs
            popup.Items.Add(mi)
            mi.BeginGroup = True
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("delete")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
        Else
            ' Each single-query item still carries the full array in Tag, and the handler uses
            ' only its first element.
            mi = New DXMenuItem("Open Query")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("edit")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Open and Run Query")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("Next")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Open as New Query (Create Clone)")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("copy")

            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Run Query with Saved Parameters")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("DoubleNext")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Run Query showing Parameters Form")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("DoubleLast")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Move Query to different group")
            mi.Tag = QueryIDs
            mi.BeginGroup = True
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("Separator")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)


            mi = New DXMenuItem("Rename or change query")
            mi.Tag = QueryIDs
            mi.BeginGroup = False
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("Rename")
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
            popup.Items.Add(mi)
            mi = New DXMenuItem("Delete Query")
            mi.Tag = QueryIDs
            mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("delete")
            popup.Items.Add(mi)
            mi.BeginGroup = True
            AddHandler mi.Click, AddressOf ContextMenuItem_Click
        End If
        Return popup
    End Function
    ''' <summary>
    ''' The group ID is stored as a one-element array so the shared click handler can read it as
    ''' sel(0), the same way it reads query IDs.
    ''' </summary>
    Public Shared Function CreateContextMenuGroup(GroupId As Guid) As DXPopupMenu
        Dim popup As New DXPopupMenu
        Dim mi As DXMenuItem
        mi = New DXMenuItem("Rename Group")
        mi.Tag = New Guid() {GroupId}
        mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("rename")
        AddHandler mi.Click, AddressOf ContextMenuItem_Click
        popup.Items.Add(mi)
        mi = New DXMenuItem("Delete Group")
        mi.Tag = New Guid() {GroupId}
        mi.ImageOptions.Image = GlobalAppProperties.GlobalImages.GetImage16x16("Delete")
        AddHandler mi.Click, AddressOf ContextMenuItem_Click
        popup.Items.Add(mi)
        Return popup
    End Function
    ''' <summary>
    ''' Casts the Tag back to a Guid array and dispatches on the caption text. Any exception,
    ''' including the one for an unknown caption, is passed to the application's exception handler
    ''' rather than escaping the menu event.
    ''' </summary>
    Private Shared Sub ContextMenuItem_Click(sender As Object, e As EventArgs)
        Try
            Dim m As DXMenuItem = TryCast(sender, DXMenuItem)
            Dim sel() As Guid = m.Tag
            Select Case m.Caption
                Case "Open and Run Query"
                    Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(sel(0))
                    ' The form's auto-run timer is turned off before RunQuery(Nothing) is called
                    ' directly.
                    frm.tmrAutoRun.Enabled = False
                    frm.RunQuery(Nothing)
                Case "Rename or change query"
                    Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(sel(0))
                    ' Calls SaveQuery on the opened form with the arguments False and True.
                    frm.SaveQuery(False, True)
                Case "Open Query"
                    Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(sel(0))
                Case "Open as New Query (Create Clone)"
                    ' The clone gets a fresh GUID and IsNewQuery, so it is opened as a new query
                    ' and does not overwrite the source.
                    Dim nq As LplQuries = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.GetQueryClone(sel(0))
                    nq.IsNewQuery = True
                    nq.fld_QueryGUID = Guid.NewGuid
                    ' The suffix digit comes from the current millisecond: for example 437 Mod 9 =
                    ' 5, plus 1 gives " - Copy 6". The result is always between 1 and 9.
                    nq.fld_QueryName = nq.fld_QueryName & " - Copy " & CStr(DateTime.Now.Millisecond Mod 9 + 1)
                    Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(nq)
                    ' IsDirty marks the clone as changed, so it counts as unsaved until the user
                    ' saves it.
                    frm.IsDirty = True
                Case "Run Query with Saved Parameters"
                    RunSelectedQueriesWithSavedParameters(New Guid() {sel(0)})
                Case "Run Query showing Parameters Form"
                    Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(sel(0))
                    frm.RunWithParameters()

                Case "Open Selected Queries"
                    OpenQueries(sel)
                Case "Open Selected Queries as New (Create Clones)"
                    ' A single suffix is computed once, so every clone made from this selection
                    ' gets the same " - Copy n" digit.
                    Dim dif As Integer = DateTime.Now.Millisecond Mod 9 + 1
                    For Each i As Guid In sel
                        Dim nq As LplQuries = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.GetQueryClone(i)
                        nq.IsNewQuery = True
                        nq.fld_QueryGUID = Guid.NewGuid
                        nq.fld_QueryName = nq.fld_QueryName & " - Copy " & CStr(dif)
                        Dim frm As frmLogReportCommand = GlobalAppProperties.AppForms?.AppMainForm?.OpenQueryForm(nq)
                        frm.IsDirty = True
                    Next
                    Return
                Case "Open and Run Selected Queries"
                    RunSelectedQueries(sel, False, "")
                Case "Run Selected Queries with Saved Parameters"
                    RunSelectedQueriesWithSavedParameters(sel)
                Case "Run Selected Queries showing Parameters Form"
                    RunSelectedQueries(sel, True, "")
                Case "Move Selected Queries"
                    MoveSelectedQueries(sel)
                Case "Delete Selected Queries"
                    DeleteSelectedQueries(sel)
                Case "Move Query to different group"
                    MoveSelectedQueries(New Guid() {sel(0)})
                Case "Delete Query"
                    DeleteSelectedQueries(New Guid() {sel(0)})
                Case "Rename Group"
                    RenameGroup(sel(0))
                Case "Delete Group"
                    DeleteGroup(sel(0))
                Case Else
                    Throw New NotImplementedException(m.Caption + " command is not implemented")
            End Select
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user confirm or choose a group, then deletes that group and every query in it after
    ''' a second confirmation.
    ''' </summary>
    Public Shared Sub DeleteGroup(groupid As Guid)
        Dim frmg As New frmSelectGroup
        If groupid <> Guid.Empty Then
            frmg.SelectedGroupId = groupid
        End If
        If HelpersUI.ShowDialog(frmg) <> DialogResult.OK Then Exit Sub
        ' When the lookup succeeds, the group's name is then read from the Groups record to build
        ' the confirmation message.
        If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups.FindBy_QueryGroupGUID(frmg.SelectedGroupId) Then
            Dim msg As String = String.Format("Are you sure you want to delete the group '{0}' and all of its queries?", GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups.sfld_QueryGroupName)
            If Not GlobalAppProperties.MessageBoxes.ShowConfirm(msg, "") Then Exit Sub
            ' The loop scans the Queries cursor from the start. After each deletion it rewinds to
            ' the first record, so the loop ends only when a full pass reaches EOF without finding
            ' another query in the group.
            GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.Rewind()
            Do While GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.EOF = False
                If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.fld_QueryGroupGUID = frmg.SelectedGroupId Then
                    GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.MarkAsDeleted()
                    GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.Rewind()
                Else
                    GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.MoveNext()
                End If
            Loop
            ' The group itself is marked deleted after its queries, and one SaveAllChanges call
            ' then persists all of these deletions together.
            GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups.MarkAsDeleted()
            GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.SaveAllChanges()
            GlobalAppProperties.AppForms?.AppMainForm?.LoadQueries(Guid.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Lets the user pick a group and enter a new name. Cancelling the dialog, or choosing a group
    ''' the lookup cannot find, changes nothing.
    ''' </summary>
    Public Shared Sub RenameGroup(groupid As Guid)
        Dim frmg As New frmRenameGroup
        If groupid <> Guid.Empty Then
            frmg.SelectedGroupId = groupid
        End If
        If HelpersUI.ShowDialog(frmg) <> DialogResult.OK Then Exit Sub
        If GlobalAppProperties.AppForms?.AppMainForm.QueriesSet.Groups.FindBy_QueryGroupGUID(frmg.SelectedGroupId) Then
            ' The new name is written to the Groups record found by the lookup above, then saved
            ' and the list reloaded.
            GlobalAppProperties.AppForms.AppMainForm.QueriesSet.Groups.sfld_QueryGroupName = frmg.NewName
            GlobalAppProperties.AppForms?.AppMainForm.QueriesSet.SaveAllChanges()
            GlobalAppProperties.AppForms?.AppMainForm.LoadQueries(Guid.Empty)
        End If
    End Sub
End Class
