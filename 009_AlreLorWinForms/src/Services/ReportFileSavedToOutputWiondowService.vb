' Reports a saved file to the user in two ways: an HTML line in the output window with links to
' open, e-mail, share or locate the file, and a desktop alert whose click opens a path menu. Each
' link target is a custom scheme prefix (wincontextmenu:, start:, sendattachment:, share:,
' showinfolder:, pathmenu:) followed by the raw path, so whatever handles the links must recognize
' each prefix. Any failure while reporting is swallowed.
Imports System.IO
Imports DevExpress.XtraRichEdit.Commands
Imports AlreLor.Services.Logging
Imports AlreLor.Services.UI
Imports AlreLor.Utilities.StringHelpers

Namespace Services

Public Class ReportFileSavedToOutputWiondowService
    Implements AlreLor.Services.Logging.IReportFileSaved


    Private outputWindow As AlreLor.WinForms.ucOutputWindow
    Public Sub New(outputWindow As AlreLor.WinForms.ucOutputWindow)
        Me.outputWindow = outputWindow
    End Sub


    ''' <summary>
    ''' The path goes through HtmlEncode only for the visible link text, while the href carries it
    ''' unchanged so the link handler gets the path exactly as given.
    ''' </summary>
    Public Shared Function FormatFileUrlHandler(fileOrFolderPath As String) As String
        Return $"<a href=""wincontextmenu:{fileOrFolderPath}"" title='Click to open Windows Explorer context menu'>{HtmlEncode(fileOrFolderPath)}</a>"
    End Function

    Public Sub ReportFileSaved(fname As String) Implements AlreLor.Services.Logging.IReportFileSaved.ReportFileSaved

        Try
            Dim msg As String = $"<br />The file {ReportFileSavedToOutputWiondowService.FormatFileUrlHandler(fname)} was saved successfully [<a href=""start:{fname}"" title='Open: click to open file with default application'>open</a> | <a href=""sendattachment:{fname}"" title='E-mail: click to attach the file to email message in your default mail client'>e-mail</a> | <a href=""share:{fname}"" title='Share: click to open the Sharing Wizard'>share</a> | <a href=""showinfolder:{fname}"" title='Open file location: click to open file location in Windows Explorer'>open file location</a>]<br />"
            ' The null-conditional call skips the HTML line when no output window was supplied,
            ' but the alert below is still shown.
            outputWindow?.AppendHtmlLine(msg)
            msg = $"The file {Path.GetFileName(fname)} was saved successfully. Click here for more options"
            ' The title takes the extension upper-cased without its dot, so report.pdf gives PDF,
            ' and clicking the alert follows a pathmenu: link for the same file.
            ServiceProviders.Instance.GetProvider(Of IAlertNotfications)().ShowAlertInformation($"Your {Path.GetExtension(fname).ToUpper().Trim("."c)} file Is saved", msg, GlobalProperties.GlobalImages.GetImage32x32("folder"), 5, Sub()
                                                                                                                                                                                                                      HelpersUI.HandleHyperLink("pathmenu:" & fname)
                                                                                                                                                                                                                  End Sub)

        Catch ex As Exception
            ' Outside a debugger the exception is dropped silently, so a failed report never
            ' reaches the code that saved the file.
            If (System.Diagnostics.Debugger.IsAttached()) Then
                GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            End If
        End Try

    End Sub
End Class

End Namespace
