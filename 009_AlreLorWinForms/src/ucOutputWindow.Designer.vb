Imports DevExpress.Utils
Imports DevExpress.XtraRichEdit
Imports DevExpress.Utils.MVVM
Imports DevExpress.Utils.MVVM.Services
Imports AlreLor.ApplicationBuildingBlocks
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.API.Native
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.DataAccess.Excel
Imports DevExpress.Utils.MVVM.UI

Partial Public Class ucOutputWindow
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Public Shared SupportedRichEditExportFormats As String() = New String() {"html", "rtf", "txt", "mht", "docx", "doc", "odt"}
End Class
