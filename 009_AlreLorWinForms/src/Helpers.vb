Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading

''' <summary>Runs work on the thread that owns a control.</summary>
Public Module ExtensionsUI
    <Extension>
    Public Sub CallOnUIThread(control As Control, action As Action)
        If control IsNot Nothing AndAlso control.InvokeRequired AndAlso Not control.IsDisposed Then
            control.Invoke(action)
        Else
            action()
        End If
    End Sub

    <Extension>
    Public Function CallOnUIThreadAsync(control As Control, action As Action) As Task
        If control IsNot Nothing AndAlso control.InvokeRequired AndAlso Not control.IsDisposed Then
            Return Task.Factory.FromAsync(control.BeginInvoke(action), AddressOf control.EndInvoke)
        End If
        action()
        Return Task.CompletedTask
    End Function
End Module

Namespace WinHelpers
    ''' <summary>The clipboard needs a single-threaded apartment: calls from other threads go through one.</summary>
    Public NotInheritable Class ClipboardThreadSafe
        Public Shared Sub SetText(text As String)
            If String.IsNullOrEmpty(text) Then Return
            If Thread.CurrentThread.GetApartmentState() = ApartmentState.STA Then
                Clipboard.SetText(text)
                Return
            End If
            Dim t As New Thread(Sub() Clipboard.SetText(text))
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            t.Join()
        End Sub
    End Class

    ''' <summary>Hands text or files to the desktop's own programs.</summary>
    Public NotInheritable Class ExternalWinPrograms
        Public Shared Sub ShowInWinExplorer(path As String)
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                Process.Start("explorer.exe", "/select,""" & path & """")
            Else
                Process.Start("xdg-open", """" & IO.Path.GetDirectoryName(path) & """")
            End If
        End Sub

        ''' <summary>Writes the text to a temporary file and opens it in the text editor.</summary>
        Public Shared Sub ShowInNotepad(text As String)
            Dim f = IO.Path.Combine(IO.Path.GetTempPath(), "text" & Guid.NewGuid().ToString("N") & ".txt")
            File.WriteAllText(f, text)
            Process.Start(If(Environment.OSVersion.Platform = PlatformID.Win32NT, "notepad.exe", "xdg-open"), """" & f & """")
        End Sub

        ''' <summary>Puts the text on the clipboard wrapped as a prompt to paste into an AI chat.</summary>
        Public Shared Sub PrepareAIPrompt(text As String)
            ClipboardThreadSafe.SetText("Please analyse the following data:" & Environment.NewLine & Environment.NewLine & text)
        End Sub
    End Class
End Namespace

Public Module XmlHelpers
    Public Function PrettyPrintXML(xml As String) As String
        Return XDocument.Parse(xml).ToString()
    End Function
End Module

Public Module JsonHelpers
    Public Function PrettyPrintJSON(json As String) As String
        Return Newtonsoft.Json.Linq.JToken.Parse(json).ToString(Newtonsoft.Json.Formatting.Indented)
    End Function
End Module

Namespace Misc
    ''' <summary>The grid's multi-line text editor, with the grid's truncate and highlight toggles.</summary>
    Public Class RepositoryItemMultiLineButtonEdit
        Inherits DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
        Public Property TruncateText As Boolean
        Public Property HighlightCellText As Boolean
        Public Property LinesCount As Integer
        Public Property ScrollBars As System.Windows.Forms.ScrollBars
    End Class
End Namespace

Namespace Global.AlreLor.Shared
    ''' <summary>The skin helpers as older code names them.</summary>
    Public NotInheritable Class SkinHelpers
        Public Shared ReadOnly Property Instance As AlreLor.WinForms.SkinHelpers
            Get
                Return AlreLor.WinForms.SkinHelpers.Instance
            End Get
        End Property
    End Class
End Namespace

Public Module StringExtensionsUI
    <Extension>
    Public Function EndsWithInvariantCultureIgnoreCase(text As String, value As String) As Boolean
        Return text IsNot Nothing AndAlso text.EndsWith(value, StringComparison.InvariantCultureIgnoreCase)
    End Function
End Module
