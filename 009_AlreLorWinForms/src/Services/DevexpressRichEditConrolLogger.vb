' Writes log entries into a DevExpress RichEditControl as HTML fragments, coloured by message
' type. Write, the LoggerBase override, builds one text line from the upper-cased type, a
' timestamp and the PrepareMessage output, then picks the matching styled Append*Line method. Each
' of those HTML-encodes the text with StringToHTML and hands the fragment to AppendLog, which runs
' the append and the scroll through CallOnUIThread. Every *Line variant adds its two trailing line
' breaks as a separate AppendLog call after the entry itself.
Imports System.Drawing
Imports DevExpress.Skins
Imports DevExpress.Utils.Menu

Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports AlreLor.Images16x16.AppIcons
Imports AlreLor.Services
Imports AlreLor.Services.Logging
Namespace Services
Public Class DevexpressRichEditConrolLogger
    Inherits LoggerBase

    ''' <summary>
    ''' AppendLog reads this property on every call, so assigning another control sends later
    ''' entries there; with Nothing, entries are dropped silently.
    ''' </summary>
    Public Property RichEditControl As RichEditControl
    Public Sub New(RichEditControl As RichEditControl)
        Me.RichEditControl = RichEditControl
    End Sub

    Private Sub AppendLog(text As String)
        ' Skips the append while the control is disposing or already disposed. With a null control
        ' both comparisons yield Nothing, which If treats as False, so nothing is written.
        If RichEditControl?.Disposing = False AndAlso RichEditControl?.IsDisposed = False Then
            RichEditControl?.CallOnUIThread(Sub()

                                                ' The append and ScrollToCaret run in the same
                                                ' delegate, so the scroll always follows the
                                                ' fragment just added.
                                                RichEditControl.Document.AppendHtmlText(text)
                                                RichEditControl.ScrollToCaret()
                                            End Sub)
        End If
    End Sub

    Private Function StringToHTML(s As String) As String
        ' The text is encoded before line breaks are inserted, otherwise "<br />" would itself be
        ' escaped. "a<b" & vbCrLf & "c" becomes "a&lt;b<br />c". A lone LF is not converted.
        Return System.Net.WebUtility.HtmlEncode(s).Replace(vbCrLf, "<br />")

    End Function
    Public Sub Append(text As String)
        AppendLog(StringToHTML(text))
    End Sub
    Public Sub AppendLine(text As String)
        AppendLog(StringToHTML(text))
        ' Two breaks after the entry leave one empty line between consecutive log entries.
        AppendLog("<br /><br />")
    End Sub
    Public Sub AppendError(text As String)
        ' The styled variants wrap the encoded text in a div with an inline colour; only the text
        ' is encoded, so the markup itself stays intact.
        AppendLog($"<div style='color: red'>{StringToHTML(text)}</div>")
    End Sub

    Public Sub AppendErrorLine(text As String)
        AppendError(text)
        AppendLog("<br /><br />")
    End Sub

    Public Sub AppendFatal(text As String)
        AppendLog($"<div style='color: magenta; font-weight: bold;'>{StringToHTML(text)}</div>")
    End Sub

    Public Sub AppendFatalLine(text As String)
        AppendFatal(text)
        AppendLog("<br /><br />")
    End Sub

    Public Sub AppendWarning(text As String)
        AppendLog($"<div style='color: #FF9900'>{StringToHTML(text)}</div>")
    End Sub

    Public Sub AppendWarningLine(text As String)
        AppendWarning(text)
        AppendLog("<br /><br />")
    End Sub

    Public Sub AppendDebug(text As String)
        AppendLog($"<div style='color: gray'>{StringToHTML(text)}</div>")
    End Sub

    Public Sub AppendDebugLine(text As String)
        AppendDebug(text)
        AppendLog("<br /><br />")
    End Sub

    Public Sub AppendHighlight(text As String)
        AppendLog($"<div style='color: green'>{StringToHTML(text)}</div>")
    End Sub

    Public Sub AppendHighlightLine(text As String)
        AppendHighlight(text)
        AppendLog("<br /><br />")
    End Sub

    Public Overrides Sub Write(type As ILogger.MessageType, Message As String, Optional Exception As Exception = Nothing)
        Try
            ' The date format string ends with a space, which separates the timestamp from the
            ' message, e.g. "WARNING: " + timestamp + " " + prepared text.
            Dim s = $"{type.ToString.ToUpper}: {Date.Now.ToString("yyyy-MM-dd HH:mm:ss ")}{PrepareMessage(type, Message, Exception)}"

            ' Info and any type not listed here are written unstyled; Fatal entries also get a
            ' "***** " prefix ahead of the type name.
            Select Case type
                Case ILogger.MessageType.Debug
                    AppendDebugLine(s)
                Case ILogger.MessageType.Info
                    AppendLine(s)
                Case ILogger.MessageType.Warning
                    AppendWarningLine(s)
                Case ILogger.MessageType.[Error]
                    AppendErrorLine(s)
                Case ILogger.MessageType.Fatal
                    AppendFatalLine("***** " + s)

                Case Else
                    AppendLine(s)

            End Select
        Catch ex As Exception
            ' Errors raised while formatting or appending are swallowed, except under an attached
            ' debugger, where they are rethrown so they become visible.
            If Debugger.IsAttached Then Throw
        End Try


    End Sub

End Class

End Namespace
