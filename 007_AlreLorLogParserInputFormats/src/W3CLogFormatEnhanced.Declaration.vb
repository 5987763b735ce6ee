Imports AlreLor.InputOutput


''' <summary>
''' Enhanced W3C log format reader. Fixes issues and extends with additional features.
''' </summary>
''' <remarks>The parser in here supports both W3C, and IIS variations. Though most common we Claritly state which common variations are supported here:
''' Technically there are some variations that are not supported her, such as 
''' The documentation form from W3C is as follows:
''' <code>
''' #Fields: date time c-ip s-ip cs-method cs-uri-stem cs-uri-query sc-status cs(User-Agent)
''' 2022-04-21 08:20:04 2001:0:5ef5:79fd:3c19:6fc7:e4c4:e72e 93.184.216.34 GET /h5g status=000 Mozilla%2F5.0+%28Macintosh%3B+Intel+%2BMac+OS+X%2010_12_6%29+AppleWebKit%2F537.36+%28KHTML%2C+like+Gecko%29+Chrome%2F100.0.4896.60+Safari%2F537.36
''' 2022-04-21 08:20:30 2001:0:9d38:79fd:3c19:6fc7:e4c4:e72e 93.184.216.34 GET /r4K5 q=eCFux
''' 2022-04-21 08:21:17 2001:0:5ef5:79fd:c2:3dc5:36b2:a60e 93.184.216.34 GET /rq1 data=Q05OLUNFUlQuY25uLWRpc2N1c3Npb24ud3NqLm5ldH51c3N5fHB3RHZiRzd0RUNoZTA1UUtJOUdOaS54NTA5LTIuSEludGVybWVkaWF0ZVJTQQ==&d=&page=1&perPage=10&q=&facet=source_category&facet=workflow_state
''' </code>
''' 
''' Most common variation issues:
''' 1) When generating logs with double quotes IIS still escapes the double quote inside the string (even if the string is changed to use single quotes!)
''' 2) When using significant logs with "space" as a delimiter, users may not be aware that it can be changed to "tab" delimiter
''' 3) Though the use of space character as a delimiter is in tact in these cases, there are circumstances that are required to deviate from the standard.
''' 
''' </remarks>
Partial Public Class W3CLogFormatEnhanced
    Inherits MultiFileReaderInputContextBase

    ''' <summary>
    ''' Passes straight to the base property, so this class and the base always hold one value.
    ''' GetEntries and InitValueExtractor both read it.
    ''' </summary>
    Protected Shadows Property TextReaderOptions As AdvancedTextReaderOptions
        Get
            Return MyBase.TextReaderOptions
        End Get
        Set(value As AdvancedTextReaderOptions)
            MyBase.TextReaderOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Passes through to the base. When False, GetEntries ignores TextRecordConfiguration and
    ''' reads with a default Stream record type.
    ''' </summary>
    Protected Shadows Property EnableAdvancedRecordConfiguration As Boolean
        Get
            Return MyBase.EnableAdvancedRecordConfiguration
        End Get
        Set(value As Boolean)
            MyBase.EnableAdvancedRecordConfiguration = value
        End Set
    End Property

    Protected Shadows Property TextRecordConfiguration As RecordTextReaderOptions
        Get
            Return MyBase.TextRecordConfiguration
        End Get
        Set(value As RecordTextReaderOptions)
            MyBase.TextRecordConfiguration = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults are space-delimited fields, double quotes for quoted values, and "[" and "]" as
    ''' an extra quote pair. Record 1 of each file is dropped as the header in GetEntries.
    ''' </summary>
    <ComponentModel.Category("1. Parsing Options")>
    <ComponentModel.Description("Delimiter configuration used to parse record lines into fields.")>
    <ComponentModel.TypeConverterAttribute("AlreLor.WinForms.PropertyGrid.PropertyHelper_CommandLineParamsTypeExpander, AlreLor.WinForms")>
    Public Property DelimiterOptions As ValueExtractors.DelimitedFieldsValueExtractor.Options = New ValueExtractors.DelimitedFieldsValueExtractor.Options() With {.DelimiterCharacter = "space", .QuoteCharacter = """", .HasHeaderRow = True, .StartQuoteCharacters = "[", .EndQuoteCharacter = "]"}


    ''' <summary>
    ''' Also forms the header prefix searched for in auto mode. "#" gives "#Fields:", and ";"
    ''' would give ";Fields:".
    ''' </summary>
    <ComponentModel.Category("1. Parsing Options")>
    <ComponentModel.Description("Lines starting with this string are treated as comments and ignored. Default is '#', which is the W3C comment prefix.")>
    <ComponentModel.DefaultValue("#")>
    Public Property CommentIndicator As String = "#"

    ''' <summary>
    ''' Compared case-insensitively, so "AUTO" also triggers detection. An explicit list skips
    ''' the file scan. With a tab delimiter and no tab in the list, its spaces become tabs.
    ''' </summary>
    <ComponentModel.Category("1. Parsing Options")>
    <ComponentModel.Description("Header field names. Set to 'auto' to detect fields from a '#Fields:' comment. Otherwise, provide field names separated by the configured delimiter (or spaces).")>
    <ComponentModel.DefaultValue("auto")>
    Public Property HeaderFields As String = "auto"

    ''' <summary>
    ''' Each extra field is added only when its source field exists. Date and time give
    ''' Date-Time, FieldNameClientIP gives User-Client-IP-Address and -Port, and
    ''' FieldNameUserAgent gives User-Agent-Parsed.
    ''' </summary>
    <ComponentModel.Category("5. Additional Fields")>
    <ComponentModel.Description("If True, adds calculated fields (for example, combined date/time, parsed user-agent, and extracted IP/port). Some calculated fields may impact performance.")>
    <ComponentModel.DefaultValue(False)>
    Public Property IncludeAdditionalFields As Boolean = False

    <ComponentModel.Category("5. Additional Fields")>
    <ComponentModel.Description("Name of the field that contains the user-agent string used for parsing device/client/OS information. Leave blank to disable user-agent parsing.")>
    <ComponentModel.DefaultValue("cs(User-Agent)")>
    Public Property FieldNameUserAgent As String = "cs(User-Agent)"

    ''' <summary>
    ''' True uses DeviceDetector.NET and False uses UAParser. Both write the same
    ''' User-Agent-Parsed field.
    ''' </summary>
    <ComponentModel.Category("5. Additional Fields")>
    <ComponentModel.Description("If True, extracts more detailed user-agent information, but may be significantly slower on large datasets.")>
    <ComponentModel.DefaultValue(False)>
    Public Property DetailedUserAgentInfo As Boolean = False

    <ComponentModel.Category("5. Additional Fields")>
    <ComponentModel.Description("Name of the field that contains the client IP address. If the value includes a port (for example, '1.2.3.4:1234'), it is split into address and port calculated fields. Leave blank to disable.")>
    <ComponentModel.DefaultValue("User-Client-IP")>
    Public Property FieldNameClientIP As String = "User-Client-IP"

    ''' <summary>
    ''' Built on first use, so the detector's setup cost is paid only when detailed parsing
    ''' runs.
    ''' </summary>
    Private m_deviceDetector As New Lazy(Of DeviceDetectorNET.DeviceDetector)(Function()
                                                                                  Dim dd As DeviceDetectorNET.DeviceDetector = New DeviceDetectorNET.DeviceDetector("")
                                                                                  dd.SetCache(New DeviceDetectorNET.Cache.DictionaryCache())
                                                                                  dd.SetRegexEngine(New DeviceDetectorNET.RegexEngine.MSRegexCompiledEngine())
                                                                                  ' This is a shared setting. -1 keeps full version
                                                                                  ' numbers, and it applies to every DeviceDetector in
                                                                                  ' the process.
                                                                                  DeviceDetectorNET.DeviceDetector.SetVersionTruncation(-1)
                                                                                  Return dd
                                                                              End Function)
    ''' <summary>
    ''' Also created only on first use.
    ''' </summary>
    Private m_UserAgentParser As New Lazy(Of UAParser.Parser)(Function()
                                                                  Dim parser = UAParser.Parser.GetDefault(New UAParser.ParserOptions() With {
                                                                    .UseCompiledRegex = True
                                                                  })
                                                                  Return parser
                                                              End Function)


    Public Sub New()
        ' Off by default, so GetEntries does not copy each line into FullRecord.
        IncludeFullRecord = False
    End Sub

End Class
