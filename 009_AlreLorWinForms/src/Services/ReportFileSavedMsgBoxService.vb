' After a file is saved, asks the user whether to open it with the default application for its
' type, and starts the file if the user agrees.
Imports System.IO
Imports AlreLor.Iternal

Namespace Services
    Public Class ReportFileSavedMsgBoxService
        Implements AlreLor.Services.Logging.IReportFileSaved
        Public Sub ReportFileSaved(fname As String) Implements AlreLor.Services.Logging.IReportFileSaved.ReportFileSaved
            Try
                If AlreLor.CommonServiceProviders.MessageBox.ShowConfirm(String.Format("File '{0}' is saved on this location:{1}'{2}'.{3}Would you like to open it using default application associated with that document type ('{4}')?", Path.GetFileName(fname), vbCrLf, Path.GetDirectoryName(fname), vbCrLf, Path.GetExtension(fname)), "") Then
                    System.Diagnostics.Process.Start(fname)
                End If
            Catch ex As Exception
                ' Errors are swallowed; with a debugger attached, they go to the global debug
                ' exception handler.
                If System.Diagnostics.Debugger.IsAttached Then GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            End Try
        End Sub
    End Class
End Namespace
