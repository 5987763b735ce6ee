Imports System.IO

Namespace FileSender
    ''' <summary>A way of sharing files, chosen in the file sharing wizard; its public properties are its options.</summary>
    Public MustInherit Class FileSenderService
        ''' <summary>
        ''' Browsable(False) keeps ServiceName and Files out of a property grid, so only the options
        ''' a subclass adds, such as TargetFolder or To, are shown there.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Property ServiceName As String
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Files As New List(Of String)

        ''' <summary>Sends Files and returns a log of what was done.</summary>
        Public MustOverride Function SendFilesAsync() As Task(Of String)

        ''' <summary>
        ''' Each call builds fresh instances, so options and Files set on services from one call do
        ''' not carry over to the next call.
        ''' </summary>
        Public Shared Function GetServices() As List(Of FileSenderService)
            Return New List(Of FileSenderService) From {
                New FolderFileSenderService With {.ServiceName = "Copy to a folder"},
                New EmailFileSenderService With {.ServiceName = "Send as e-mail attachment"}}
        End Function
    End Class

    Public Class FolderFileSenderService
        Inherits FileSenderService
        Public Property TargetFolder As String = Path.GetTempPath()

        Public Overrides Function SendFilesAsync() As Task(Of String)
            ' TargetFolder and Files are read here, before Task.Run, so the background copy works
            ' on these values even if the property or the list changes while it runs.
            Dim folder = TargetFolder
            Dim files = Me.Files.ToArray()
            Return Task.Run(Function()
                                Dim log As New Text.StringBuilder
                                ' CreateDirectory also creates missing parent folders, and it does
                                ' nothing when the folder already exists.
                                Directory.CreateDirectory(folder)
                                For Each f In files
                                    ' Only the file name is kept and File.Copy overwrites, so
                                    ' C:\a\x.txt and C:\b\x.txt both land on folder\x.txt and the
                                    ' later one wins.
                                    Dim target = Path.Combine(folder, Path.GetFileName(f))
                                    ' A failing copy faults the returned task, and files copied
                                    ' before it stay in the folder.
                                    File.Copy(f, target, True)
                                    log.AppendLine("Copied " & f & " to " & target)
                                Next
                                Return log.ToString()
                            End Function)
        End Function
    End Class

    Public Class EmailFileSenderService
        Inherits FileSenderService
        Public Property [To] As String = ""

        Public Overrides Function SendFilesAsync() As Task(Of String)
            ' An empty To passes Nothing as the recipient list rather than an array holding an
            ' empty string.
            CommonUiDialogs.ShowEmailClient(Files.ToArray(), "Sending files", "", If(String.IsNullOrEmpty([To]), Nothing, {[To]}), Nothing, Nothing)
            Return Task.FromResult("E-mail client opened with " & String.Join(", ", Files.Select(AddressOf Path.GetFileName)))
        End Function
    End Class
End Namespace
