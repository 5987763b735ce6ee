' Lets the user edit a key/value table of log parser constants in a grid, working on a copy until
' OK is pressed. Load wires the dialog buttons, adds two custom navigator buttons and binds a copy
' of the current constants through LoadData. OK validates, asks for confirmation, then SaveData
' copies the working table back into LogParserConstants.Current and saves it. The navigator
' handler asks before deleting rows and runs the two custom buttons, which either replace the
' working table from an XML file or export it to a new file.
Imports DevExpress.Utils
Imports AlreLor.WinForms
Imports AlreLor.WinForms.XtraGridHelpers
Imports AlreLor.WinForms.XtraGridHelpers.HelperFunctions

Public Class frmConstants

    ''' <summary>
    ''' Working table bound to the grid; LoadData replaces it, and SaveData and Save as copy it.
    ''' </summary>
    Private m_dtConstants As DataTable

    Private Sub frmOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
        btnOk.ImageOptions.Image = AlreLor.WinForms.SkinHelpers.Instance.GetCommonImage16x16(AlreLor.WinForms.SkinHelpers.CommonImages.OK)
        btnCancel.ImageOptions.Image = AlreLor.WinForms.SkinHelpers.Instance.GetCommonImage16x16(AlreLor.WinForms.SkinHelpers.CommonImages.Cancel)


        SetGridForEditing(GridView1)

        grd.EmbeddedNavigator.Buttons.ImageList = SvgImageCollection1

        ' nIndex sets the image index, the position and the tag suffix, so the first hint becomes
        ' tag "CustomNavButton0" (handled as load) and the second becomes "CustomNavButton1"
        ' (handled as Save as).
        Dim nIndex As Integer = 0
        For Each sHint As String In {"Load from file (e.g., values for different environments)", "Save as... export data to a new file"}
            'Add a custom button to the navigator
            Dim customButton As DevExpress.XtraEditors.NavigatorCustomButton = grd.EmbeddedNavigator.Buttons.CustomButtons.Add()
            'Specify the image and hint to be shown for the custom button
            customButton.ImageIndex = nIndex
            customButton.Index = nIndex
            customButton.Hint = sHint
            customButton.Tag = "CustomNavButton" & nIndex
            nIndex = nIndex + 1
        Next sHint

        ' A copy is loaded, so edits that are cancelled never reach the stored constants.
        LoadData(LogParserConstants.Current.Constants.Copy)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            ' ValidateData clears the marks errProvider is showing, and a False result stops the
            ' save with a warning.
            If ValidateData() = False Then
                GlobalAppProperties.MessageBoxes.ShowWarning("There was a problem with some of the data you entered. Please correct it and try again.", "")
                Exit Sub
            End If

            ' Declining leaves the dialog open with its edits intact.
            If GlobalAppProperties.MessageBoxes.ShowConfirm("Do you want to save the current changes?", "") = False Then Exit Sub
            SaveData()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Nothing is saved, so the stored constants keep their values.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub LoadData(dt As DataTable)
        m_dtConstants = dt

        ' This makes the grid reject rows that lack a Key or a Value, and it changes the table
        ' passed in.
        m_dtConstants.Columns("Key").AllowDBNull = False
        m_dtConstants.Columns("Value").AllowDBNull = False

        grd.DataSource = m_dtConstants

        ' Hide unwanted columns
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            If col.Name.StartsWith("_") Then
                col.Visible = False
            End If
        Next

        GridView1.Columns("Value").ColumnEdit = Nothing
        ' The last visible column is stretched to fill the width. Last throws if no column is
        ' visible.
        GridView1.AutoFillColumn = GridView1.Columns.Last(Function(c) c.Visible)
        HelperFunctions.FormatColumns(GridView1, True)
    End Sub

    Private Function ValidateData() As Boolean
        Dim bRtn As Boolean = True

        LplHelpers.ClearAllErrors(Me, errProvider)
        Return bRtn
    End Function

    Private Sub SaveData()
        ' A copy keeps any later edits in this table from changing the saved set.
        LogParserConstants.Current.Constants = m_dtConstants.Copy()
        LogParserConstants.Current.SaveConstants()
    End Sub

    Private Sub grd_EmbeddedNavigator_ButtonClick(sender As Object, e As DevExpress.XtraEditors.NavigatorButtonClickEventArgs) Handles grd.EmbeddedNavigator.ButtonClick
        Try
            ' Setting Handled to True cancels the delete. Either way, the Remove button is not
            ' handled further here.
            If e.Button.ButtonType = DevExpress.XtraEditors.NavigatorButtonType.Remove Then
                'confirm delete
                If GlobalAppProperties.MessageBoxes.ShowConfirm("Are you sure you want to delete this record from the data table?", "") = False Then
                    e.Handled = True
                End If
                Exit Sub
            End If

            ' If() turns a Nothing tag into False, so built-in buttons skip this branch.
            If If(e.Button.Tag?.ToString().StartsWith("CustomNavButton"), False) Then
                Dim nTag As Integer = Nothing
                ' For example, "CustomNavButton1" becomes 1.
                If Integer.TryParse(e.Button.Tag?.ToString().Replace("CustomNavButton", ""), nTag) = False Then Throw New ArgumentOutOfRangeException(String.Format("Invalid tag for custom grid navigator button: {0}", e.Button.Tag))
                e.Handled = True
                Select Case nTag
                    Case 0 'OPEN LIST
                        Dim sToLoadFrom As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowOpenFile("XML Document (*.xml)|*.xml", 0, Nothing)
                        If sToLoadFrom Is Nothing Then Exit Sub 'cancelled by user

                        ' Only the working table is replaced. The stored constants change only
                        ' after OK.
                        m_dtConstants = LogParserConstants.LoadConstantsFromfile(sToLoadFrom)
                        LoadData(m_dtConstants)

                    Case 1 'SAVE AS...
                        Dim sToSaveTo As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService).ShowSaveFile("LPL Constants - Copy", "XML Document (*.xml)|*.xml", Nothing, 0)
                        If sToSaveTo Is Nothing Then Exit Sub 'cancelled by user

                        ' Export the table shown in the grid, then put the stored set back.
                        Dim dtStored As DataTable = LogParserConstants.Current.Constants
                        LogParserConstants.Current.Constants = m_dtConstants.Copy()
                        Try
                            ' SaveConstantsToFile writes Current.Constants, so the grid's copy is
                            ' swapped in for the write.
                            LogParserConstants.Current.SaveConstantsToFile(sToSaveTo)
                        Finally
                            ' Finally puts the stored set back even if the write throws.
                            LogParserConstants.Current.Constants = dtStored
                        End Try

                    Case Else
                        ' Only tags 0 and 1 are handled. This exception and any others go to the
                        ' application handler below.
                        Throw New ArgumentOutOfRangeException(String.Format("Event handler for {0} is not implemented.", e.Button.Tag))
                End Select
            End If
        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try
    End Sub
End Class
