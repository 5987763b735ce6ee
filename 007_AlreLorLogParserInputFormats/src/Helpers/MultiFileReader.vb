' Presents a queue of files, resolved from a pattern with optional recursion, as one sequence of
' text read through AdvancedTextReader. Only one file is open at a time: when the current reader
' runs out, it is closed and the next queued name is opened, until the queue is empty and Nothing
' is returned. Records are either single lines, counted in CurrentLineNum, or whole files when
' EntireFileIsOneRecord is set or GetNextFileContent is called. CurrentFilename, CurrentLineNum
' and CurrentLine describe the last value handed out.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Helpers
Public Class MultiFileReader
    Dim _files As Queue(Of String)
    Dim _currStream As TextReader
    Dim _currLine As String = Nothing
    Dim _currLineNum As Integer = 0
    Dim _currFileName As String = Nothing
    Dim _LinesToSkip As Integer = 0
    Dim _Codepage As Integer = 0
    Dim _EntireFileIsOneRecord As Boolean = False


    Dim _EndOfLine As String = ""

    Public Property TextReaderOptions As InputOutput.AdvancedTextReaderOptions = Nothing

    Private Shared filesRegex As New Regex("\s*[;,]\s*(?!(?<=(?:^|[;,])\s*""(?:[^""]|""""|\\"")*[;,]\s*)(?:[^""]|""""|\\"")*""\s*(?:[;,]|$))")
    Private Shared processArgumentsRegex As New Regex("^stdout://(?<exepath>.*?)<(?<args>.*)>$", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.Singleline Or RegexOptions.IgnorePatternWhitespace)
    Private Shared trimChars() As Char = New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, """"c, "'"c}

    Sub New(from As String, Recurse As Integer, optins As InputOutput.AdvancedTextReaderOptions, EntireFileIsOneRecord As Boolean)
        TextReaderOptions = optins
        _EntireFileIsOneRecord = EntireFileIsOneRecord
        ' The options are used as given, and every file opened later shares them.
        _files = InputOutput.MultiFileTextReaderFactory.UnglobFilesRecurse(from, Recurse, True)

    End Sub

    Sub New(ByVal from As String, LinesToSkip As Integer, Codepage As Integer, ByVal Recurse As Integer, EntireFileIsOneRecord As Boolean)
        ' The property is always Nothing at this point, so options are always built from the
        ' arguments; LinesToSkip 2 sets SkipFirstLines to 2, and a negative LinesToSkip makes
        ' CUInt throw an OverflowException.
        If TextReaderOptions Is Nothing Then
            TextReaderOptions = New InputOutput.AdvancedTextReaderOptions
            TextReaderOptions.SkipFirstLines = CUInt(LinesToSkip)
            TextReaderOptions.CodePage = Codepage
        End If

        _EntireFileIsOneRecord = EntireFileIsOneRecord
        _files = InputOutput.MultiFileTextReaderFactory.UnglobFilesRecurse(from, Recurse, True)
    End Sub

    Private Function ReadStreamLine() As String
        If _currStream Is Nothing Then
            Return Nothing
        Else
            Return _currStream.ReadLine
        End If
    End Function

    Public Function GetNextLine() As String
        If _currStream Is Nothing Then
            If Not OpenNextFile() Then
                Return Nothing
            End If
        End If
        If _EntireFileIsOneRecord Then
            'Reads entire file as a single record
            _currLine = _currStream.ReadToEnd
            _currStream.Close()
            _currStream = Nothing
            Return _currLine
        Else
            _currLine = ReadStreamLine()
            If _currLine IsNot Nothing Then
                _currLineNum += 1
                Return _currLine
            Else
                _currStream.Close()
                _currStream = Nothing
                ' The recursive call opens the next queued file, so empty files are passed over
                ' and only an exhausted queue returns Nothing.
                Return GetNextLine()
            End If
        End If
    End Function

    Public Function GetNextFileContent(ByVal codepage As Integer) As String
        If _currStream Is Nothing Then
            If Not OpenNextFile() Then
                Return Nothing
            End If
        End If
        ' If GetNextLine has already read part of this file, only the remainder is returned.
        _currLine = _currStream.ReadToEnd
        _currStream.Close()
        _currStream = Nothing
        _currLineNum = 1
        Return _currLine
    End Function



    Private Function OpenNextFile() As Boolean
        If _files.Count > 0 Then
            _currLineNum = 0
            _currFileName = _files.Dequeue
            Dim f As Stream = InputOutput.StreamFactory.GetStream(_currFileName)
            _currStream = New InputOutput.AdvancedTextReader(f, TextReaderOptions)

            If _LinesToSkip > 0 Then
                Dim i As Integer = 1
                ' And evaluates both sides, so a line is also read on the test that ends the loop:
                ' with _LinesToSkip 3, three lines are consumed and _currLineNum becomes 3.
                While i < _LinesToSkip And (ReadStreamLine() IsNot Nothing)
                    i += 1
                End While
                _currLineNum += i
            End If
            Return True
        Else
            Return False
        End If

    End Function

    Private Shared Function Unglob(ByVal initial As String, searchPattern As String, ByVal recurse As Integer) As String()
        Dim sourceFiles As New List(Of String)()
        Dim stack As New Stack(Of String)()
        stack.Push(initial)
        While stack.Count > 0
            Dim current = stack.Pop()
            Try
                sourceFiles.AddRange(Directory.GetFiles(current, searchPattern))
                ' Depth is the number of backslashes left after removing initial from the path:
                ' initial itself is 0, and C:\logs\a under C:\logs is 1. Files are collected
                ' before this check, so a directory at the limit still contributes its files.
                ' Recurse 0 stays in initial, and a negative value never stops the descent.
                If recurse >= 0 AndAlso (current.Replace(initial, "").Split("\"c).Length - 1) >= recurse Then
                    Continue While
                End If
                For Each d As String In Directory.GetDirectories(current)
                    stack.Push(d)
                Next
            Catch e As Exception
                Throw
            End Try
        End While
        Return sourceFiles.ToArray()
    End Function





    Public ReadOnly Property Files As Queue(Of String)
        Get
            Return _files
        End Get
    End Property

    Public Sub Close()
        ' Only the open file is closed; queued names remain, so a later GetNextLine opens the next
        ' one.
        If _currStream IsNot Nothing Then
            _currStream.Close()
            _currStream = Nothing
            _currFileName = Nothing
            _currLineNum = 0
        End If
    End Sub


    Public ReadOnly Property CurrentFilename As String
        Get
            Return _currFileName
        End Get
    End Property


    Public ReadOnly Property CurrentLineNum As Integer
        Get
            Return _currLineNum
        End Get
    End Property

    Public ReadOnly Property CurrentLine As String
        Get
            Return _currLine
        End Get
    End Property

    Public Property EndOfLine() As String
        Get
            Return _EndOfLine
        End Get
        Set(ByVal value As String)
            _EndOfLine = value
        End Set
    End Property



End Class
End Namespace
