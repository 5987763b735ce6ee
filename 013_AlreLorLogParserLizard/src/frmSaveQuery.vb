' A modal dialog that collects a title, a query group and a SQL-storage choice for saving a query,
' and can restyle the tab header of the owning window. On Load it binds the group combo to the
' main form's query set, preselects the group passed in through SelectedGroupId or else the first
' one, and disables OK when there are no groups. The OK handler checks the title and, for new
' queries, asks for confirmation on a name clash before closing with DialogResult.OK. Callers then
' read QueryTitle, SelectedGroupId, SaveToSQL and TabAppearance.
Imports AlreLor.WinForms

''' <summary>
''' Form used to save queries
''' </summary>
Public Class frmSaveQuery
    ''' <summary>
    ''' Group requested by the caller; it is applied only during Load, so it must be set before the
    ''' form is shown.
    ''' </summary>
    Private m_GropupId As Guid = Guid.Empty
    Public Property AsNew As Boolean = False

    Public Property SelectedGroupId As Guid
        Get
            ' Reads the combo, not m_GropupId, so callers get the user's final choice.
            Return cmbQueryGroups.SelectedValue
        End Get
        Set(ByVal value As Guid)
            m_GropupId = value
        End Set
    End Property

    Public Property QueryTitle As String
        Get
            Return txtTitle.Text.Trim
        End Get
        Set(ByVal value As String)

            ' Both getter and setter trim, so surrounding spaces never reach the caller.
            txtTitle.Text = value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Style for the owner's tab header; Nothing means the default look. It is created on demand by
    ''' SimpleButton1_Click.
    ''' </summary>
    Public Property TabAppearance As DevExpress.Utils.AppearanceObject = Nothing

    Public ReadOnly Property SaveToSQL As Boolean
        Get
            Return chkSaveToSQL.Checked
        End Get
    End Property

    Private Sub frmSaveQuery_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AcceptButton = btnOk
        CancelButton = btnCancel
        btnOk.Image = SkinHelpers.Instance.GetCommonImage16x16(SkinHelpers.CommonImages.save)
        btnCancel.Image = SkinHelpers.Instance.GetCommonImage16x16(SkinHelpers.CommonImages.delete)

        LoadData()
        If cmbQueryGroups.Items.Count > 0 Then
            ' Guid.Empty means no group was requested, so the first group is selected.
            If m_GropupId = Guid.Empty Then
                cmbQueryGroups.SelectedIndex = 0
            Else
                cmbQueryGroups.SelectedValue = m_GropupId
            End If
        End If


        ' Without any group the query cannot be stored in the query set, so OK is disabled.
        If cmbQueryGroups.Items.Count = 0 Then
            btnOk.Enabled = False
            btnCancel.ToolTip = "Cannot save the query because the query set is not loaded. You can only save the query as a file."
        End If

        ' SQL storage needs both a registered product and a non-empty connection string.
        If Not GlobalAppProperties.LicenseHelpers.IsRegisteredProduct OrElse MyAppSettings.SqlDbConnectionString = "" Then
            chkSaveToSQL.Enabled = False
        End If

    End Sub

    Private Sub LoadData()
        ' If the main form is unavailable, the null-conditional chain yields Nothing, the combo
        ' stays empty and Load disables OK.
        cmbQueryGroups.DataSource = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Groups.DefaultView
        ' These are the column names of the Groups table that is shown and returned as the value.
        cmbQueryGroups.DisplayMember = "QueryGroupName"
        cmbQueryGroups.ValueMember = "QueryGroupGUID"

    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        ' A blank title shows an error and leaves the dialog open.
        If txtTitle.Text.Trim <> "" Then

            ' The name check runs only for new saves; saving over an existing query skips it.
            If AsNew Then
                ' Check if the query already exists

                If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.FindBy_QueryName(txtTitle.Text.Trim) Then
                    ' The message depends on whether the group read from the query set differs
                    ' from the selected group.
                    If GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.Queries.fld_QueryGroupGUID <> cmbQueryGroups.SelectedValue Then
                        ' Answering No returns without closing, so the user can rename the query.
                        If Not GlobalAppProperties.MessageBoxes.ShowConfirm("A query with the same name exists in a different group. Do you want to save anyway? Click No to rename it.", "") Then
                            Return
                        End If
                    Else
                        If Not GlobalAppProperties.MessageBoxes.ShowConfirm("A query with the same name already exists. Do you want to save anyway? Click No to rename it.", "") Then
                            Return
                        End If
                    End If


                End If

            End If


            DialogResult = DialogResult.OK
            Close()
        Else
            GlobalAppProperties.MessageBoxes.ShowError("Please enter a query title.", "")
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        DialogResult = DialogResult.Cancel
        Close()

    End Sub

    Private Sub newGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            Dim box = New InputBoxDialog("Please enter a group name", "New group")
            box.txtInput.Text = "New group"
            ' Cancel or a blank name adds no group.
            If HelpersUI.ShowDialog(box) <> DialogResult.OK Then
                Return
            End If
            If box.txtInput.Text.Trim = "" Then
                Return
            End If
            ' AddGroup returns the new group's id, which is selected once the bound combo is
            ' refreshed.
            Dim id As Guid = GlobalAppProperties.AppForms?.AppMainForm?.QueriesSet.AddGroup(box.txtInput.Text)
            cmbQueryGroups.Refresh()
            cmbQueryGroups.SelectedValue = id
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub


    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        GlobalAppProperties.MessageBoxes.ShowInfo("When using local file storage, if a user saves a query, another user must recreate the same query to use it. With Log Parser Lizard, you can save queries in a SQL Server database to share them between users. You can set up the database in the Settings dialog box. This feature is available only to company license holders.", "")
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Try
            Dim dlg = New frmProperties
            ' The property editor needs an object to edit. Edits go into this same instance, which
            ' the caller can read later.
            If TabAppearance Is Nothing Then
                TabAppearance = New DevExpress.Utils.AppearanceObject
            End If
            dlg.SelectedObject = TabAppearance
            If HelpersUI.ShowDialog(dlg) = DialogResult.OK Then
                ' The tab belongs to the document hosting Owner, and the style is applied to both
                ' its normal and active headers.
                Dim doc As DevExpress.XtraBars.Docking2010.Views.Tabbed.Document = GlobalAppProperties.AppForms?.AppMainForm?.DocumentManager1.GetDocument(Owner)
                doc.Appearance.Header.Assign(TabAppearance)
                doc.Appearance.HeaderActive.Assign(TabAppearance)
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Try
            Dim doc As DevExpress.XtraBars.Docking2010.Views.Tabbed.Document = GlobalAppProperties.AppForms?.AppMainForm?.DocumentManager1.GetDocument(Owner)
            ' Resetting clears the stored style and assigns fresh default appearances to both
            ' headers.
            TabAppearance = Nothing
            doc.Appearance.Header.Assign(New DevExpress.Utils.AppearanceObject)
            doc.Appearance.HeaderActive.Assign(New DevExpress.Utils.AppearanceObject)

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub
End Class
