Imports System.ComponentModel
Imports System.Xml

''' <summary>
''' Reads log4j/log4net XML layout files: a sequence of log4j:event elements without a root
''' element. Each event is one record.
''' </summary>
Public Class Log4jXmlReader
    Inherits MultiStreamReaderInputContextBase

    Public Overrides Function GetInputTypeCode() As String
        Return "log4jXML"
    End Function

    Protected Overrides Sub InitValueExtractor()
        ValueExtractor = New InputOutput.ValueExtractors.ObjectPropertiesValueExtractor(GetType(Log4jEvent))
    End Sub

    ''' <summary>
    ''' One record, filled by ParseEvent from one event element. A property is Nothing where its
    ''' attribute or element is absent, and TimeStamp then falls back to the epoch.
    ''' </summary>
    Public Class Log4jEvent
        Public Property Logger As String
        Public Property TimeStamp As Date
        Public Property Level As String
        Public Property Thread As String
        Public Property Message As String
        Public Property Throwable As String
        Public Property MachineName As String
        Public Property Application As String
        Public Property UserName As String
        Public Property ClassName As String
        Public Property Method As String
        Public Property File As String
        Public Property Line As String
    End Class

    Public Overrides Function GetEnumerator() As IEnumerator
        Return GetEvents().GetEnumerator()
    End Function

    Private Iterator Function GetEvents() As IEnumerable(Of Log4jEvent)
        ' Shared by all streams. Each stream that fails to parse uses up one, and the failure that
        ' takes the count below zero is rethrown. With ErrorsToIgonre = 2, the third failing
        ' stream stops the read.
        Dim errorsLeft As Integer = ErrorsToIgonre
        For Each item In InputOutput.StreamFactory.GetStreams(From, Recurse)
            Using s As IO.Stream = item.Item2
                CurrentStreamName = item.Item1
                StreamRecordIndex = 0
                ' Events are collected first and yielded after the parse. So events read before a
                ' parse error in a stream are still returned, and the XML reader is closed before
                ' the consumer sees any record.
                Dim events As New List(Of Log4jEvent)
                Try
                    ' The log4j prefix is declared here because the files carry no root element.
                    Dim ns As New XmlNamespaceManager(New NameTable())
                    ns.AddNamespace("log4j", "http://jakarta.apache.org/log4j/")
                    ' Fragment conformance lets the reader accept several top-level event
                    ' elements.
                    Dim settings As New XmlReaderSettings() With {.ConformanceLevel = ConformanceLevel.Fragment}
                    Using xr = XmlReader.Create(s, settings, New XmlParserContext(Nothing, ns, Nothing, XmlSpace.None))
                        ' ReadToFollowing skips everything up to the next event element in the
                        ' log4j namespace. XNode.ReadFrom consumes that element and leaves the
                        ' reader after it, so the loop goes on with the next one.
                        While xr.ReadToFollowing("event", "http://jakarta.apache.org/log4j/")
                            events.Add(ParseEvent(CType(XNode.ReadFrom(xr), XElement)))
                        End While
                    End Using
                Catch ex As Exception
                    errorsLeft -= 1
                    If errorsLeft < 0 Then Throw
                End Try
                For Each e In events
                    StreamRecordIndex += 1
                    Yield e
                Next
            End Using
        Next
    End Function

    Private Shared Function ParseEvent(x As XElement) As Log4jEvent
        Dim l4j As XNamespace = "http://jakarta.apache.org/log4j/"
        ' Gathers the properties/data name-value pairs. data stays Nothing when there is no
        ' properties element. A repeated name makes ToDictionary throw, and that counts as an
        ' error of the stream.
        Dim data = x.Element(l4j + "properties")?.Elements(l4j + "data").ToDictionary(Function(d) CStr(d.Attribute("name")), Function(d) CStr(d.Attribute("value")))
        ' Looks up one property name and gives Nothing when it is absent.
        Dim prop = Function(n As String) If(data IsNot Nothing AndAlso data.ContainsKey(n), data(n), Nothing)
        Dim loc = x.Element(l4j + "locationInfo")
        Dim ms As Long = 0
        ' timestamp is milliseconds since the Unix epoch in UTC, for example 1000 is one second
        ' after it. A missing or non-numeric value leaves ms at 0, so TimeStamp becomes the epoch
        ' shown in local time.
        Long.TryParse(CStr(x.Attribute("timestamp")), ms)
        Return New Log4jEvent With {
            .Logger = CStr(x.Attribute("logger")),
            .TimeStamp = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(ms).ToLocalTime(),
            .Level = CStr(x.Attribute("level")),
            .Thread = CStr(x.Attribute("thread")),
            .Message = CStr(x.Element(l4j + "message")),
            .Throwable = CStr(x.Element(l4j + "throwable")),
            .MachineName = prop("log4jmachinename"),
            .Application = prop("log4japp"),
            .UserName = prop("log4net:UserName"),
            .ClassName = CStr(loc?.Attribute("class")),
            .Method = CStr(loc?.Attribute("method")),
            .File = CStr(loc?.Attribute("file")),
            .Line = CStr(loc?.Attribute("line"))}
    End Function
End Class
