' Shows the DevExpress report format-string editor as a modal dialog and returns the chosen format
' string paired with its category name, or Nothing unless the user confirms with OK. Without a
' component, the main form, then the active form, becomes owner and supplies the site.
Imports DevExpress.Data.Helpers
Imports DevExpress.Office.Forms
Imports DevExpress.Office.Localization
Imports DevExpress.Office.PInvoke
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraReports.UserDesigner

''' <summary>
''' Several commonly used UI Dialogs from the DevExpress
''' libraries
''' </summary>
Public Class CommonDevExpressUiDialogs




    Public Shared Function GetFormatString(format As String, parrent As System.ComponentModel.Component) As Tuple(Of String, String)

        If parrent Is Nothing OrElse
            TryCast(parrent, System.ComponentModel.Component) Is Nothing Then
            parrent = GlobalProperties.AppForms.MainForm
        End If

        If parrent Is Nothing Then
            parrent = Form.ActiveForm
        End If

        Dim site = parrent.Site

        Using dlg = New XRFormatStringEditorForm(format, site, Nothing)
            ' Components that are not windows give no explicit owner here.
            If dlg.ShowDialog(TryCast(parrent, IWin32Window)) = DialogResult.OK Then
                Return New Tuple(Of String, String)(dlg.EditValue, dlg.CategoryName)
            Else
                Return Nothing
            End If
        End Using
    End Function

End Class
