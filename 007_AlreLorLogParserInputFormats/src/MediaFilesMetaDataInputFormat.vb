' Turns each file matched by the input path into one MediaMetaDataRecord and exposes it as a row
' of fields. OpenInputImplementation sets Items to the lazy GetEntries iterator, so files are read
' only as rows are pulled. GetEntries filters paths by extension unless IncludeAllFiles is set,
' and opens each one with TagLib: directly for a path on disk, otherwise through a stream wrapped
' in SimpleStreamAbstraction. Each file gets its own record built from FileInfo and TagLib data,
' or a record flagged PossiblyCorrupt if an exception occurs. InitValueExtractor maps the public
' properties of MediaMetaDataRecord to output fields. Option Compare Text makes the "=" string
' comparisons here case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.IO

Public Class MediaFilesMetaDataInputFormat
    Inherits EnumerableInputContext

    Public Overrides Function GetInputTypeCode() As String
        Return "MediaFiles"
    End Function

    ''' <summary>
    ''' Adapts an already opened Stream to TagLib's IFileAbstraction, so TagLib can parse sources
    ''' that are not local files. It returns the same stream for both reading and writing.
    ''' </summary>
    Public Class SimpleStreamAbstraction
        Implements TagLib.File.IFileAbstraction

        Private _stram As System.IO.Stream
        Private _name As String

        Public Sub New(name As String, stream As Stream)
            Me._name = name
            Me._stram = stream
        End Sub

        ''' <summary>
        ''' Closes whatever stream TagLib hands back. A Nothing argument is ignored.
        ''' </summary>
        Public Sub CloseStream(stream As Stream) Implements TagLib.File.IFileAbstraction.CloseStream
            If stream IsNot Nothing Then
                stream.Close()
            End If
        End Sub

        Public ReadOnly Property Name As String Implements TagLib.File.IFileAbstraction.Name
            Get
                Return Me._name
            End Get
        End Property

        Public ReadOnly Property ReadStream As Stream Implements TagLib.File.IFileAbstraction.ReadStream
            Get
                Return Me._stram
            End Get
        End Property

        Public ReadOnly Property WriteStream As Stream Implements TagLib.File.IFileAbstraction.WriteStream
            Get
                Return Me._stram
            End Get
        End Property
    End Class

    Public Class MediaMetaDataRecord

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies file system data first, then TagLib file data, then media properties. The method
        ''' returns early when f or p is Nothing, so the later groups keep their defaults (Nothing
        ''' or zero). IncludeTags is only stored here.
        ''' </summary>
        Public Sub New(name As String, fullName As String, fi As System.IO.FileInfo, f As TagLib.File, p As TagLib.Properties, t As TagLib.Tag,
                       IncludeMediaProperties As Boolean, IncludeTags As Boolean)
            m_IncludeTags = IncludeTags
            m_IncludeMediaProperties = IncludeMediaProperties
            Me.Name = name
            Me.FullName = fullName
            ' Takes the text after the last dot and lowercases it, so "clip.MP4" gives "mp4". With
            ' no dot, LastIndexOf returns -1 and the whole string is kept.
            Me.Extension = fullName.Substring(fullName.LastIndexOf(".") + 1).ToLower
            If fi IsNot Nothing Then
                Me.Directory = fi.DirectoryName
                Me.LengthInBytes = fi.Length
                Me.CreationTime = fi.CreationTime
                Me.LastAccessTime = fi.LastAccessTime
                Me.LastWriteTime = fi.LastWriteTime
                Me.IsReadOnly = fi.IsReadOnly
                ' The "G" format writes combined flags as a comma-separated list of names.
                Me.Attributes = fi.Attributes.ToString("G")
            End If
            If f Is Nothing Then
                Exit Sub
            End If
            Me.MimeType = f.MimeType
            Me.Writeable = f.Writeable
            Me.PossiblyCorrupt = f.PossiblyCorrupt
            Me.TagTypes = f.TagTypes.ToString("G")
            Me.TagTypesOnDisk = f.TagTypesOnDisk.ToString("G")

            ' This one builder is reused for the codec list after Clear, so the corruption text
            ' must be stored before that happens.
            Dim sb As New Text.StringBuilder

            If f.CorruptionReasons IsNot Nothing Then
                ' Blank reasons are skipped and each kept reason ends with "; ". For example,
                ' reasons "a", "" and "b" give "a; b; ".
                For Each r In f.CorruptionReasons
                    If String.IsNullOrWhiteSpace(r) Then
                        Continue For
                    End If
                    sb.Append(r)
                    sb.Append("; ")
                Next
                Me.CorruptionReasons = sb.ToString
            End If

            If p Is Nothing Then
                Exit Sub
            End If

            ' The full readable dump of the properties object is made only when the caller allows
            ' it. GetEntries allows it only for supported extensions.
            If m_IncludeMediaProperties Then
                MediaProperties = Utilities.GenericObjectSerializer.DumpObjectToReadableStringWithNewLines(p, "")
            End If

            If p.Codecs IsNot Nothing Then
                sb.Clear()
                ' Null codec entries are skipped. Each description is followed by "; ", the same
                ' as the corruption reasons.
                For Each c In p.Codecs
                    If c Is Nothing Then
                        Continue For
                    End If
                    sb.Append(c.Description)
                    sb.Append("; ")
                Next
                Me.Codecs = sb.ToString
            End If

            ' A zero or negative duration leaves every duration field as Nothing.
            If p.Duration.Ticks > 0 Then
                DurationTimeSpan = p.Duration
                ' Builds a Date whose time of day equals the duration by counting ticks from
                ' 0001-01-01 and then moving to 1900. For example, 90 seconds gives 0001-01-01
                ' 00:01:30, and adding 1899 years gives 1900-01-01 00:01:30. Durations of a day or
                ' more carry over into the date part.
                Dim dtd As New Date(p.Duration.Ticks, DateTimeKind.Local)
                dtd = dtd.AddYears(1899)
                Me.Duration = dtd
                Me.DurationInDays = p.Duration.TotalDays
                Me.DurationInHours = p.Duration.TotalHours
                Me.DurationInMinutes = p.Duration.TotalMinutes
                Me.DurationInSeconds = p.Duration.TotalSeconds
                ' CLng rounds the fractional milliseconds to the nearest whole number, with ties
                ' going to the even value.
                Me.DurationInMilliseconds = CLng(p.Duration.TotalMilliseconds)
            End If


            Me.MediaTypes = p.MediaTypes.ToString("G")
            Me.Description = p.Description
            ' TagLib reports missing values as zero or less. These are turned into Nothing so they
            ' show as empty rather than 0.
            Me.AudioBitrate = If(p.AudioBitrate <= 0, CType(Nothing, Integer?), p.AudioBitrate)
            Me.AudioSampleRate = If(p.AudioSampleRate <= 0, CType(Nothing, Integer?), p.AudioSampleRate)
            Me.BitsPerSample = If(p.BitsPerSample <= 0, CType(Nothing, Integer?), p.BitsPerSample)
            Me.AudioChannels = If(p.AudioChannels <= 0, CType(Nothing, Integer?), p.AudioChannels)
            Me.VideoWidth = If(p.VideoWidth <= 0, CType(Nothing, Integer?), p.VideoWidth)
            Me.VideoHeight = If(p.VideoHeight <= 0, CType(Nothing, Integer?), p.VideoHeight)
            Me.PhotoWidth = If(p.PhotoWidth <= 0, CType(Nothing, Integer?), p.PhotoWidth)
            Me.PhotoHeight = If(p.PhotoHeight <= 0, CType(Nothing, Integer?), p.PhotoHeight)
            Me.PhotoQuality = If(p.PhotoQuality <= 0, CType(Nothing, Integer?), p.PhotoQuality)
            ' Photo dimensions take priority over video dimensions. Width and height are chosen
            ' separately, but Resolution needs both.
            If Me.PhotoHeight IsNot Nothing Then
                Me.Height = Me.PhotoHeight
            ElseIf Me.VideoHeight IsNot Nothing Then
                Me.Height = Me.VideoHeight
            End If

            If Me.PhotoWidth IsNot Nothing Then
                Me.Width = Me.PhotoWidth
            ElseIf Me.VideoWidth IsNot Nothing Then
                Me.Width = Me.VideoWidth
            End If

            If Me.Height IsNot Nothing AndAlso Me.Width IsNot Nothing Then
                ' For example, PhotoWidth 4000 and PhotoHeight 3000 give "4000x3000".
                Me.Resolution = $"{Me.Width.Value}x{Me.Height.Value}"
            End If
        End Sub
        Private m_IncludeMediaProperties As Boolean = False
        Private m_IncludeTags As Boolean = False

        <Category("1. File")>
        <Description("File name without directory path.")>
        Public Property Name As String

        <Category("1. File")>
        <Description("Full file path.")>
        Public Property FullName As String

        <Category("1. File")>
        <Description("Directory path of the file.")>
        Public Property Directory As String

        <Category("1. File")>
        <Description("File extension without the leading dot.")>
        Public Property Extension As String

        <Category("1. File")>
        <Description("File size in bytes.")>
        Public Property LengthInBytes As Long

        <Category("1. File")>
        <Description("True if the file is read-only.")>
        Public Property IsReadOnly As Boolean

        <Category("1. File")>
        <Description("File attributes as a formatted string.")>
        Public Property Attributes As String

        <Category("1. File")>
        <Description("File creation timestamp (local time).")>
        Public Property CreationTime As DateTime

        <Category("1. File")>
        <Description("Last access timestamp (local time).")>
        Public Property LastAccessTime As DateTime

        <Category("1. File")>
        <Description("Last write timestamp (local time).")>
        Public Property LastWriteTime As DateTime

        <Category("2. Metadata")>
        <Description("MIME type detected for the media file, if available.")>
        Public Property MimeType As String

        <Category("2. Metadata")>
        <Description("True if the media file is writeable by TagLib.")>
        Public Property Writeable As Boolean

        <Category("2. Metadata")>
        <Description("True if the file is possibly corrupt according to TagLib.")>
        Public Property PossiblyCorrupt As Boolean

        <Category("2. Metadata")>
        <Description("Corruption reasons reported by TagLib, if any.")>
        Public Property CorruptionReasons As String

        <Category("2. Metadata")>
        <Description("Tag types detected on disk (as reported by TagLib).")>
        Public Property TagTypesOnDisk As String

        <Category("2. Metadata")>
        <Description("Tag types detected (as reported by TagLib).")>
        Public Property TagTypes As String

        <Category("3. Media")>
        <Description("Best-effort width in pixels (derived from photo/video width).")>
        Public Property Width As Integer? = Nothing

        <Category("3. Media")>
        <Description("Best-effort height in pixels (derived from photo/video height).")>
        Public Property Height As Integer? = Nothing

        <Category("3. Media")>
        <Description("Resolution formatted as '{Width}x{Height}' when available.")>
        Public Property Resolution As String = Nothing

        <Category("3. Media")>
        <Description("Photo width in pixels, if available.")>
        Public Property PhotoWidth As Integer? = Nothing

        <Category("3. Media")>
        <Description("Photo height in pixels, if available.")>
        Public Property PhotoHeight As Integer? = Nothing

        <Category("3. Media")>
        <Description("Photo quality value reported by TagLib, if available.")>
        Public Property PhotoQuality As Integer? = Nothing

        <Category("3. Media")>
        <Description("Video width in pixels, if available.")>
        Public Property VideoWidth As Integer? = Nothing

        <Category("3. Media")>
        <Description("Video height in pixels, if available.")>
        Public Property VideoHeight As Integer? = Nothing

        <Category("3. Media")>
        <Description("Media types reported by TagLib.")>
        Public Property MediaTypes As String

        <Category("3. Media")>
        <Description("List of codecs (description strings) reported by TagLib.")>
        Public Property Codecs As String

        <Category("3. Media")>
        <Description("Media description reported by TagLib.")>
        Public Property Description As String

        <Category("3. Media")>
        <Description("Audio bitrate in kbps, if available.")>
        Public Property AudioBitrate As Integer? = Nothing

        <Category("3. Media")>
        <Description("Audio sample rate in Hz, if available.")>
        Public Property AudioSampleRate As Integer? = Nothing

        <Category("3. Media")>
        <Description("Audio bits per sample, if available.")>
        Public Property BitsPerSample As Integer? = Nothing

        <Category("3. Media")>
        <Description("Number of audio channels, if available.")>
        Public Property AudioChannels As Integer? = Nothing

        <Category("3. Media")>
        <Description("Media duration as TimeSpan, if available.")>
        Public Property DurationTimeSpan As TimeSpan? = Nothing

        <Category("3. Media")>
        <Description("Media duration as DateTime for UI display compatibility, if available.")>
        Public Property Duration As Date? = Nothing

        <Category("3. Media")>
        <Description("Duration in days, if available.")>
        Public Property DurationInDays As Double? = Nothing

        <Category("3. Media")>
        <Description("Duration in hours, if available.")>
        Public Property DurationInHours As Double? = Nothing

        <Category("3. Media")>
        <Description("Duration in minutes, if available.")>
        Public Property DurationInMinutes As Double? = Nothing

        <Category("3. Media")>
        <Description("Duration in seconds, if available.")>
        Public Property DurationInSeconds As Double? = Nothing

        <Category("3. Media")>
        <Description("Duration in milliseconds, if available.")>
        Public Property DurationInMilliseconds As Long? = Nothing

        <Category("4. Details")>
        <Description("Dump of TagLib media properties (only when enabled).")>
        Public Property MediaProperties As String
    End Class

    ''' <summary>
    ''' OpenInputImplementation turns this into ErrorsToIgonre: -1 when True, 0 when False. Per-file
    ''' exceptions inside GetEntries are caught and turned into records either way.
    ''' </summary>
    <Category("4. Error handling")>
    <Description("If True, errors encountered while reading files are ignored. If False, processing stops on the first error.")>
    <DefaultValue(True)>
    Public Property IgnoreErrors As Boolean = True

    ''' <summary>
    ''' Passed unchanged to UnglobFilesRecurse as the recursion depth.
    ''' </summary>
    <Category("2. Input")>
    <Description("Maximum subdirectory recursion level when enumerating files. 0 disables recursion; -1 enables unlimited recursion.")>
    <DefaultValue(-1)>
    Public Property Recurse As Integer = -1

    <Category("3. Extraction options")>
    <Description("If False, do not extract media properties from media files (image, video, audio, etc.).")>
    <DefaultValue(True)>
    Public Property IncludeMediaProperties As Boolean = True

    ''' <summary>
    ''' Files with unsupported extensions are still opened with TagLib. Their MediaProperties dump
    ''' is never produced.
    ''' </summary>
    <Category("3. Extraction options")>
    <Description("If True, include all files in the result set, not only supported media formats.")>
    <DefaultValue(False)>
    Public Property IncludeAllFiles As Boolean = False

    ''' <summary>
    ''' Forwarded to every record constructor as IncludeTags.
    ''' </summary>
    <Category("3. Extraction options")>
    <Description("If True, include tags for media files. May significantly decrease performance.")>
    <DefaultValue(False)>
    Private Property IncludeTags As Boolean = False

    ''' <summary>
    ''' Lowercase extensions without the dot, checked by IsSupportedMediaFormat. Entries listed
    ''' twice, such as "mpg" and "m4p", change nothing, because the lookup returns on the first
    ''' match.
    ''' </summary>
    Private _supprotedExtensions() As String = {
"mkv",
"ogv",
"avi",
"wmv",
"asf",
"mp4",
"m4p",
"m4v",
"mpeg",
"mpg",
"mpe",
"mpv",
"mpg",
"m2v",
"aa",
"aax",
"aac",
"aiff",
"ape",
"dsf",
"flac",
"m4a",
"m4b",
"m4p",
"mp3",
"mpc",
"mpp",
"ogg",
"oga",
"wav",
"wma",
"wv",
"webm",
"bmp",
"gif",
"jpeg",
"jpg",
"pbm",
"pgm",
"ppm",
"pnm",
"pcx",
"png",
"tiff",
"tif",
"dng",
"svg"
}

    Protected Overrides Sub InitValueExtractor()
        ' Output fields come from the public properties of MediaMetaDataRecord, so adding a
        ' property there adds a field.
        ValueExtractor = New InputOutput.ValueExtractors.ObjectPropertiesValueExtractor(GetType(MediaMetaDataRecord))
    End Sub
    ''' <summary>
    ''' No file is touched here. GetEntries is an iterator, so enumeration, filtering and TagLib
    ''' parsing all happen as Items is advanced.
    ''' </summary>
    Protected Overrides Sub OpenInputImplementation(from As String)
        ExtendedFields = True

        If IgnoreErrors Then
            ErrorsToIgonre = -1
        Else
            ErrorsToIgonre = 0
        End If
        ' GetEntries reads Me.From, so From must be set before this line runs.
        Items = GetEntries().GetEnumerator()
    End Sub

    Protected Overrides Sub CloseInputImplementation(abort As Boolean)
        MyBase.CloseInputImplementation(abort)
    End Sub

    Protected Iterator Function GetEntries() As IEnumerable(Of MediaMetaDataRecord)
        ' Expands the From pattern into concrete paths, descending subdirectories as far as
        ' Recurse allows.
        Dim files = InputOutput.MultiFileTextReaderFactory.UnglobFilesRecurse(Me.From, Recurse, True)
        For Each fname In files
            Dim ret As MediaMetaDataRecord = Nothing
            Try

                ' The format check is done once and used twice: to skip the file and to decide
                ' whether the properties dump is made.
                Dim isSupprtedFmt As Boolean = IsSupportedMediaFormat(fname)
                If Not IncludeAllFiles AndAlso Not isSupprtedFmt Then
                    Continue For
                End If
                Dim sa As Long = -1
                Dim sn$ = fname
                Dim sfname As String = Nothing
                Dim sdirname As String = Nothing

                Dim isReadOnly As Boolean = True
                Dim fi As System.IO.FileInfo = Nothing
                Dim mf As TagLib.File
                ' A path that exists on disk is opened by TagLib from its file name and has
                ' FileInfo data. Any other path is opened by StreamFactory and parsed from the
                ' stream. In that case sfname and fi stay Nothing, so the record has no Name or
                ' file system fields, and FullName is the path as given.
                If File.Exists(fname) Then
                    sfname = Path.GetFileName(fname)
                    fi = New FileInfo(fname)
                    sdirname = fi.DirectoryName
                    sn = fi.FullName
                    sfname = fi.Name
                    sa = fi.Length
                    isReadOnly = fi.IsReadOnly
                    mf = TagLib.File.Create(fname)
                Else
                    Dim ios = InputOutput.StreamFactory.GetStream(fname)
                    sa = ios.Length
                    Dim fss As New SimpleStreamAbstraction(fname, ios)
                    mf = TagLib.File.Create(fss)
                End If
                ' The record copies every value it needs during construction, which is why the
                ' TagLib file can be disposed right after this line.
                ret = New MediaMetaDataRecord(sfname, sn, fi, mf, mf.Properties, mf.Tag, isSupprtedFmt AndAlso IncludeMediaProperties, IncludeTags)
                mf.Dispose()

            Catch ex As Exception
                ' Any failure while opening or parsing still yields a row, with the exception
                ' message as the corruption reason and the path as given in Name.
                ret = New MediaMetaDataRecord
                ret.CorruptionReasons = ex.Message
                ret.PossiblyCorrupt = True
                ret.Name = fname
                Try
                    ' Tries to fill the size from disk. For non-disk paths or missing files the
                    ' exception is swallowed and LengthInBytes stays 0.
                    ret.LengthInBytes = New FileInfo(ret.Name).Length
                Catch

                End Try


            End Try


            ' Files skipped by the extension filter reach Continue For before this point and yield
            ' nothing.
            If ret IsNot Nothing Then
                Yield ret
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns True only when the text after the last dot matches a listed extension. For example,
    ''' "song.FLAC " is trimmed and lowercased to "flac" and matches. A name with no dot is compared
    ''' as a whole and normally finds no match.
    ''' </summary>
    Private Function IsSupportedMediaFormat(fname As String) As Boolean
        ' A null or blank path counts as unsupported, so it is skipped unless IncludeAllFiles is
        ' set.
        If String.IsNullOrWhiteSpace(fname) Then
            Return False
        End If
        Dim ext As String = fname.Substring(fname.LastIndexOf(".") + 1).ToLower.Trim
        If Not String.IsNullOrWhiteSpace(ext) Then
            For Each e In _supprotedExtensions
                If e = ext Then
                    Return True
                End If
            Next
        End If


        Return False
    End Function

End Class
