' Supplies the W3C input context's two halves: an iterator that streams data lines from every
' input stream, and the setup of the extractor that splits those lines into named fields.
' GetEntries skips comment and header lines. Just before yielding each line, it records the stream
' name, line number, record index and optionally the full line on the instance, so those
' properties describe the line the consumer holds. InitValueExtractor takes field names from
' HeaderFields or from a '#Fields:' directive and wraps a LogW3CValueExtractor in a
' CompositeValueExtractor. When IncludeAdditionalFields is set, it also adds calculated fields for
' date-time, client address and port, and the parsed user agent. Option Compare Text makes the '='
' comparisons with 'auto' and 'tab' case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Runtime.CompilerServices

Imports AlreLor.InputOutput
Imports AlreLor.InputOutput.ValueExtractors


Partial Public Class W3CLogFormatEnhanced
    Inherits MultiFileReaderInputContextBase

    ''' <summary>
    ''' Each call starts a fresh iterator; no stream is opened until the first MoveNext.
    ''' </summary>
    Public Overrides Function GetEnumerator() As IEnumerator
        Return GetEntries().GetEnumerator()
    End Function

    Public Overrides Function GetInputTypeCode() As String
        Return "W3C"
    End Function

    Protected Iterator Function GetEntries() As IEnumerable(Of String)

        Dim cfg As RecordTextReaderOptions
        ' Without the advanced configuration, every physical line is one record.
        If EnableAdvancedRecordConfiguration Then
            cfg = TextRecordConfiguration
        Else
            cfg = New RecordTextReaderOptions() With {.RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.SingleLineRecord}
        End If

        ' Budget of failing files for this pass. Each exception decrements it and rethrows
        ' below zero. With 3, the first three failing files are skipped and the fourth error
        ' propagates; 0 rethrows the first. A failure mid-file drops that file's
        ' remaining lines but keeps those already yielded.
        Dim errCount = Me.ErrorsToIgonre
        For Each fi In StreamFactory.GetStreams(Me.From, Me.Recurse)
            Using stream = fi.Item2
                Try
                    Me.StreamLineNumber = 0
                    Me.CurrentStreamName = fi.Item1
                    ' Position state resets for each stream. recnum counts only yielded lines,
                    ' starting at 1 in each stream.
                    StreamRecordIndex = 0
                    Dim recnum = 1L

                    Using reader0 = New AdvancedTextReader(fi.Item2, Me.TextReaderOptions)
                        Using reader = New RecordTextReader(reader0, cfg)
                            Dim line As String = Nothing
                            While True
                                line = reader.ReadLine()
                                If line Is Nothing Then Exit While
                                If line.StartsWith(CommentIndicator) Then Continue While
                                If Me.DelimiterOptions.HasHeaderRow Then
                                    ' This test uses the reader's own record number, not recnum.
                                    ' With the default options HasHeaderRow is True, so the
                                    ' reader's first record is never yielded.
                                    If reader.CurrentRecordNumber = 1 Then Continue While
                                End If
                                Me.StreamLineNumber = reader.CurrentLineNumber
                                Me.StreamRecordIndex = recnum
                                If Me.IncludeFullRecord Then
                                    Me.FullRecord = line
                                End If
                                recnum += 1
                                ' The readers stay open while the consumer holds the line. They
                                ' are disposed when iteration moves past this stream, ends, or is
                                ' abandoned through Dispose.
                                Yield line
                            End While
                        End Using
                    End Using
                Catch ex As Exception
                    errCount -= 1
                    If errCount < 0 Then Throw
                End Try
            End Using
        Next
    End Function

    Protected Overrides Sub InitValueExtractor()
        Dim cfg = Me.TextRecordConfiguration

        Dim linenumber = 1
        Dim commentIndicatorFields = Me.CommentIndicator & "Fields:"

        Dim fields As String = Nothing
        ' A non-blank HeaderFields value other than 'auto' is used as given; 'auto' in any case,
        ' or a blank value, starts detection.
        If Not Me.HeaderFields = "auto" And Not String.IsNullOrWhiteSpace(Me.HeaderFields) Then
            fields = Me.HeaderFields
        Else
            ' This default list stays in effect unless a '#Fields:' directive is found during the
            ' scan below.
            fields = "date time s-sitename s-ip cs-method cs-uri-stem cs-uri-query s-port cs-username c-ip cs(User-Agent) cs(Cookie) cs-host sc-status sc-substatus sc-win32-status sc-bytes cs-bytes User-Client-IP"
            ' Every stream is scanned, and a later directive overwrites an earlier one. linenumber
            ' is shared across streams and counts non-comment lines and directives, starting from
            ' 1. After 99 counted lines in total, each later stream stops on its first counted
            ' line, before that line's directive check.
            For Each fi In StreamFactory.GetStreams(Me.From, Me.Recurse)
                Using fi.Item2
                    Using reader0 = New AdvancedTextReader(fi.Item2, Me.TextReaderOptions)
                        Using reader = New RecordTextReader(reader0, cfg)
                            Dim line As String = Nothing
                            While True
                                line = reader.ReadLine()
                                If line Is Nothing Then Exit While
                                If line.StartsWith(Me.CommentIndicator) AndAlso Not line.StartsWith(commentIndicatorFields) Then Continue While
                                If fields Is Nothing Then fields = line
                                linenumber += 1
                                If linenumber > 100 Then
                                    Exit While
                                End If
                                If line.StartsWith(commentIndicatorFields) Then
                                    ' The +1 skips the one character after the colon, so '#Fields:
                                    ' date time c-ip' gives 'date time c-ip'.
                                    fields = line.Substring(commentIndicatorFields.Length + 1)
                                    Exit While
                                End If
                            End While
                        End Using
                    End Using
                End Using
            Next
        End If

        'If delimiter option is tab, and fields doesn't have a tab, then assume that all spaces must be tabs.
        If Me.DelimiterOptions.DelimiterCharacter = "tab" AndAlso Not fields.Contains(vbTab) Then
            ' Example: 'date time c-ip' with the tab delimiter becomes 'date', 'time' and 'c-ip'
            ' joined by tab characters.
            fields = fields.Replace(" ", Me.DelimiterOptions.GetDelimiterChar)
        End If

        Dim dv = New LogW3CValueExtractor(Me.DelimiterOptions, fields, Me.Culture)
        dv.ReservedFieldNames.AddRange({"RecordIndex", "FullRecord", "StreamRecordIndex", "StreamLineNumber", "StreamName"})
        Dim cmp = New CompositeValueExtractor()
        cmp.ValueExtractors.Add(dv)
        ' Init runs before the GetFieldIndex lookups below, and all calculated fields are appended
        ' after it.
        cmp.Init()
        Me.ValueExtractor = cmp

        If IncludeAdditionalFields = False Then Exit Sub

        'DateTime value extractor:
        Dim DateFieldIndex = cmp.GetFieldIndex("date")
        Dim TimeFieldIndex = cmp.GetFieldIndex("time")
        ' The indexes are captured by the closures. A negative index means the field name is
        ' absent, and the calculated field is then not added.
        If DateFieldIndex >= 0 AndAlso TimeFieldIndex >= 0 Then
            Dim dt As New CalculatedField("Date-Time", GetType(DateTime),
                                          Function(v, o)
                                              Try
                                                  ' Both casts expect the extractor to type these
                                                  ' fields as Date and TimeSpan; any cast error is
                                                  ' swallowed and gives Nothing. Example: date
                                                  ' 2022-04-21 and time 08:20:04 give 2022-04-21
                                                  ' 08:20:04, and .Date drops any time part carried by
                                                  ' the date value.
                                                  Dim dateOnly = DirectCast(v.GetValue(DateFieldIndex), Date?)
                                                  Dim timeOnly = DirectCast(v.GetValue(TimeFieldIndex), TimeSpan?)
                                                  ' When only the time is missing, the date is returned on
                                                  ' its own; without a date there is no value.
                                                  If Not dateOnly.HasValue AndAlso Not timeOnly.HasValue Then Return Nothing
                                                  If Not timeOnly.HasValue Then Return dateOnly
                                                  If Not dateOnly.HasValue Then Return Nothing
                                                  Return (dateOnly.Value.Date + timeOnly.Value)
                                              Catch ex As Exception
                                              End Try
                                              Return Nothing
                                          End Function)
            cmp.CalculatedFields.Add(dt)
        End If

        'Client IP Extractor
        Dim IPAddressFieldIndex = cmp.GetFieldIndex(FieldNameClientIP)
        If IPAddressFieldIndex >= 0 Then

            'Address part, without the port.
            Dim IPAddressOnlyExtractor As New CalculatedField("User-Client-IP-Address", GetType(String),
                                          Function(v, o)
                                              Try
                                                  Dim addressOnly = CStr(v.GetValue(IPAddressFieldIndex))
                                                  If String.IsNullOrWhiteSpace(addressOnly) Then Return Nothing
                                                  Dim ix = addressOnly.LastIndexOf(":")
                                                  If ix >= 0 AndAlso (addressOnly.IndexOf(":") = ix OrElse addressOnly(ix - 1) = "]"c) Then
                                                      Return addressOnly.Substring(0, ix)
                                                  Else
                                                      Return addressOnly
                                                  End If
                                              Catch ex As Exception
                                              End Try
                                              Return Nothing
                                          End Function)
            cmp.CalculatedFields.Add(IPAddressOnlyExtractor)
            'Port part of the address.
            Dim IPPortExtractor As New CalculatedField("User-Client-IP-Port", GetType(Integer?),
                                          Function(v, o)
                                              Try
                                                  Dim addressOnly = CStr(v.GetValue(IPAddressFieldIndex))
                                                  If String.IsNullOrWhiteSpace(addressOnly) Then Return Nothing
                                                  Dim ix = addressOnly.LastIndexOf(":")
                                                  ' This uses the same colon test as the address
                                                  ' field, so the two fields agree on whether a port
                                                  ' exists. A non-numeric port makes Integer.Parse
                                                  ' throw, which is caught and gives Nothing.
                                                  If ix >= 0 AndAlso (addressOnly.IndexOf(":") = ix OrElse addressOnly(ix - 1) = "]"c) Then
                                                      Return Integer.Parse(addressOnly.Substring(ix + 1))
                                                  Else
                                                      Return Nothing
                                                  End If
                                              Catch ex As Exception
                                              End Try
                                              Return Nothing
                                          End Function)
            cmp.CalculatedFields.Add(IPPortExtractor)
        End If
        Dim UserAgentFieldIndex = cmp.GetFieldIndex(FieldNameUserAgent)
        If UserAgentFieldIndex >= 0 Then
            Dim UA As New CalculatedField("User-Agent-Parsed", GetType(String),
                                          Function(v, o)
                                              Try
                                                  Dim userAgent = CStr(v.GetValue(UserAgentFieldIndex))
                                                  ' Results come through the shared cache, so a
                                                  ' repeated agent string costs one dictionary lookup
                                                  ' after its first parse.
                                                  Return GetUserAgentString(userAgent)
                                              Catch ex As Exception
                                              End Try
                                              Return Nothing
                                          End Function)
            ' Both variants use the name 'User-Agent-Parsed' and only one is added, so the output
            ' column is the same whichever parser DetailedUserAgentInfo selects.
            Dim UADetailed As New CalculatedField("User-Agent-Parsed", GetType(String),
                                          Function(v, o)
                                              Try
                                                  Dim userAgent = CStr(v.GetValue(UserAgentFieldIndex))
                                                  Return GetUserAgentStringDDN(userAgent)
                                              Catch ex As Exception
                                              End Try
                                              Return Nothing
                                          End Function)
            If Me.DetailedUserAgentInfo = False Then
                cmp.CalculatedFields.Add(UA)
            Else
                cmp.CalculatedFields.Add(UADetailed)
            End If
        End If
    End Sub

End Class
