' Makes the settings of each supported input format editable in a Windows Forms PropertyGrid, with
' one wrapper class per format, each deriving from LogParserFormatPropertiesBase. Every wrapper
' builds its own format object in a field initializer, hands it out unchanged through
' LogParserObject, and reports InputFormat as its direction along with a fixed FormatType code.
' Its public properties forward each get and set straight to that object, so the object holds all
' the state and the grid always reflects it. Attributes control how the grid shows them: Category
' groups them, DefaultValue decides bold display and Reset, Description fills the help pane, and
' Editor attaches a custom editing control.
Option Explicit On 
Imports System.ComponentModel
Imports AlreLor.WinForms.PropertyGrid
Imports AlreLor.WinForms.RegExBuilder
Imports AlreLor.LogParser.InputFormats

Namespace LogParserFormatsProperties
    ''' <summary>
    ''' Wraps a RegexInputFormat instead of a COM context. Its settings therefore use that class's
    ''' member names, such as ConfigFile and CodePage, rather than the lower-case COM names used by
    ''' most of the later wrappers.
    ''' </summary>
    Public Class RegexProperties : Inherits LogParserFormatPropertiesBase
        ''' <summary>
        ''' Created once with the wrapper and never reassigned. Every property below and
        ''' LogParserObject all refer to this same RegexInputFormat for the wrapper's lifetime.
        ''' </summary>
        Private o As New RegexInputFormat
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' RegularExpressionEnhancedProperties returns the same code 19, so FormatType
                ' alone cannot tell these two wrappers apart. The concrete wrapper type, or the
                ' type of the object from LogParserObject, can.
                Return 19
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                ' Returned typed as Object. Code that needs RegexInputFormat members has to cast
                ' it, and a cast to one of the MSUtil context types would fail for this wrapper.
                Return o
            End Get
        End Property
        ''' <summary>
        ''' The grid edits this value through PropertyHelper_SelectFile. Because the editor is named
        ''' by type, renaming it breaks the build, unlike the string-named editor further down.
        ''' Reset writes back "regexconfig.xml", a bare file name with no folder, and
        ''' RegexInputFormat decides how to resolve it.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("regexconfig.xml")>
        <Description("Default value: regexconfig.xml. ")>
        <Editor(GetType(PropertyHelper_SelectFile), GetType(Drawing.Design.UITypeEditor))>
        Public Property ConfigFile As String
            Get
                Return o.ConfigFile
            End Get
            Set(ByVal Value As String)
                o.ConfigFile = Value
            End Set
        End Property
        ''' <summary>
        ''' According to its Description, 0 allows no invalid records and -1 ignores them all. The
        ''' setter passes any Int32 through, so other negative numbers reach RegexInputFormat
        ''' exactly as typed.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0 - no errors allowed. To ignore all: -1")>
        Public Property NumberOfInvalidRecordsToAllow As Int32
            Get
                Return o.NumberOfInvalidRecordsToAllow
            End Get
            Set(ByVal Value As Int32)
                o.NumberOfInvalidRecordsToAllow = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(False)>
        <Description("Default value: False. ")>
        Public Property ReplaceInvalidFieldsWithNull As Boolean
            Get
                Return o.ReplaceInvalidFieldsWithNull
            End Get
            Set(ByVal Value As Boolean)
                o.ReplaceInvalidFieldsWithNull = Value
            End Set
        End Property
        ''' <summary>
        ''' Forwarded unchanged, so a negative count reaches RegexInputFormat as it is. Non-numeric
        ''' text is rejected by the grid's integer conversion before this setter runs.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0. ")>
        Public Property TextLinesToSkip As Integer
            Get
                Return o.TextLinesToSkip
            End Get
            Set(ByVal Value As Integer)
                o.TextLinesToSkip = Value
            End Set
        End Property
        ''' <summary>
        ''' 65001 is both the grid's default marker and, per the Description, UTF-8. The integer is
        ''' passed on unchanged, so RegexInputFormat decides whether a given code page number is
        ''' accepted.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(65001)>
        <Description("Code page of the log files. Default is UTF-8 (65001).")>
        Public Property CodePage As Integer
            Get
                Return o.CodePage
            End Get
            Set(ByVal Value As Integer)
                o.CodePage = Value
            End Set
        End Property
        ''' <summary>
        ''' Recurse and IgnoreErrors have no Category, so the grid lists them under its default Misc
        ''' group rather than with the Format Properties settings above.
        ''' </summary>
        <DefaultValue(0)>
        <Description("Recursion level (max subdirectory recursion level). 0 disables subdirectory recursion; -1 enables unlimited recursion.")>
        Public Property Recurse As Integer
            Get
                Return o.Recurse
            End Get
            Set(ByVal Value As Integer)
                o.Recurse = Value
            End Set
        End Property
        ''' <summary>
        ''' There is no DefaultValue here, so the grid has no value to reset this flag to.
        ''' </summary>
        <Description("Ignore errors (set error fields to NULL). Set to TRUE when debugging RegEx configuration.")>
        Public Property IgnoreErrors As Boolean
            Get
                Return o.IgnoreErrors
            End Get
            Set(ByVal Value As Boolean)
                o.IgnoreErrors = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Wraps the MSUtil registry input context. Its three settings keep the context's own
    ''' lower-case member names, and since none has a DisplayName, those names are what the grid
    ''' shows.
    ''' </summary>
    Public Class RegistryInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As MSUtil.COMRegistryInputContextClass = New MSUtil.COMRegistryInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 14
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        ''' <summary>
        ''' The grid treats -1 as this setting's default. The Recurse settings of the regex,
        ''' text-line and text-word wrappers use 0 instead, so a value copied between wrappers can
        ''' appear changed in one grid and unchanged in another.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(-1)>
        <Description("Default value: -1")>
        Public Property recurse As Integer
            Get
                Return o.recurse
            End Get
            Set(ByVal Value As Integer)
                o.recurse = Value
            End Set
        End Property
        ''' <summary>
        ''' The separator string is forwarded as typed. Reset writes back the single character "|",
        ''' and any other string, including an empty one, shows in bold.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("|")>
        <Description("Default value: |")>
        Public Property multiSZSep As String
            Get
                Return o.multiSZSep
            End Get
            Set(ByVal Value As String)
                o.multiSZSep = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("ASC")>
        <Description("Default value: ASC")>
        Public Property binaryFormat As String
            Get
                Return o.binaryFormat
            End Get
            Set(ByVal Value As String)
                o.binaryFormat = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Wraps RegularExpressionEnhanced. It is the only wrapper here that spreads its settings over
    ''' several numbered categories and exposes a list of field definitions through DataFields.
    ''' </summary>
    Public Class RegularExpressionEnhancedProperties : Inherits LogParserFormatPropertiesBase
        Private o As New RegularExpressionEnhanced
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 19
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' The editor is named by a string, so its type is resolved at run time from the
        ''' AlreLor.RegExBuilder assembly. Renaming that class, its namespace or the assembly gives
        ''' no compile error.
        ''' </summary>
        <Category("1. Regular Expression parsing configuration")>
        <DisplayName("Line Regular Expression")>
        <Description("Use this regular expression to get the records that match the text line and parse the fields. " &
                     "If you leave this empty, entire file content is a record and fields are extracted using FullRecordRegExParser " &
                     "(useful for extracting fields from large amount of text based files,for instance Bad.Email.log files)")>
        <Editor("AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionStringBuilder, AlreLor.WinForms", GetType(Drawing.Design.UITypeEditor))>
        Public Property LineRegularExpression As String
            Get
                Return o.LineRegularExpression
            End Get
            Set(ByVal Value As String)
                o.LineRegularExpression = Value
            End Set
        End Property
        <Category("1. Regular Expression parsing configuration")>
        <Description("A record can span trough multiple lines if the RegEx does not match the text (like in lo4net/log4j and similar logs).")>
        Public Property MultilineRecord As Boolean
            Get
                Return o.MultilineRecord
            End Get
            Set(ByVal Value As Boolean)
                o.MultilineRecord = Value
            End Set
        End Property
        ''' <summary>
        ''' Kept as its own setting beside LineRegularExpression. The wrapper passes the two strings
        ''' through independently, so any rule linking them, such as which one applies when the
        ''' other is empty, lives in RegularExpressionEnhanced. The multiline editor is referenced
        ''' by type and checked when the code is compiled.
        ''' </summary>
        <Category("1. Regular Expression parsing configuration")>
        <Description("Use this regular expression to parse fields from a full record (instead of just the first line if this is empty string)")>
        <Editor(GetType(PropertyHelper_MultilineTextBox), GetType(Drawing.Design.UITypeEditor))>
        Public Property FullRecordRegExParser As String
            Get
                Return o.FullRecordRegExParser
            End Get
            Set(ByVal Value As String)
                o.FullRecordRegExParser = Value
            End Set
        End Property
        ''' <summary>
        ''' Typed as the nested FieldDetection enumeration, so the grid shows a drop-down of that
        ''' enumeration's members instead of free text. The selected member is stored on the format
        ''' object as is.
        ''' </summary>
        <Category("1. Regular Expression parsing configuration")>
        <Description("GroupOrder: get Data Fields values in match groups by the same order (no group name is needed);" &
                     "NamedGroups: get values in matched regex groups with the same name (group name is needed);" &
                     "MatchesOrder: get values from matches (no regex groups are required);")>
        <DefaultValue(1)>
        Public Property RegexFieldsMode As RegularExpressionEnhanced.FieldDetection
            Get
                Return o.RegexFieldsMode
            End Get
            Set(ByVal Value As RegularExpressionEnhanced.FieldDetection)
                o.RegexFieldsMode = Value
            End Set
        End Property
        ''' <summary>
        ''' Forwarded unchanged. This wrapper neither trims the prefix nor treats an empty string
        ''' specially, so those choices are left to RegularExpressionEnhanced.
        ''' </summary>
        <Category("1. Regular Expression parsing configuration")>
        <Description("Ignore lines that starts with this string")>
        Public Property Comment As String
            Get
                Return o.Comment
            End Get
            Set(ByVal Value As String)
                o.Comment = Value
            End Set
        End Property

        ''' <summary>
        ''' Declared before the record-field settings but shown after them. The grid sorts
        ''' categories by name, so the "1." to "4." prefixes put parsing first and error handling
        ''' last, whatever order the properties are declared in.
        ''' </summary>
        <Category("3. File options")>
        <DefaultValue(0)>
        <Description("Recursion level (max subdirectory recursion level). 0 disables subdirectory recursion; -1 enables unlimited recursion.")>
        Public Property Recurse As Integer
            Get
                Return o.Recurse
            End Get
            Set(ByVal Value As Integer)
                o.Recurse = Value
            End Set
        End Property

        <Category("2. Record fields")>
        <Description("Adds text field to the output with the full text of the record.")>
        Public Property IncludeFullRecord As Boolean
            Get
                Return o.IncludeFullRecord
            End Get
            Set(ByVal Value As Boolean)
                o.IncludeFullRecord = Value
            End Set
        End Property
        ''' <summary>
        ''' Nothing here creates the list. Whatever RegularExpressionEnhanced holds, Nothing
        ''' included, is what the grid receives, and the setter replaces the object's list reference
        ''' with whatever list it is given.
        ''' </summary>
        <Category("2. Record fields")>
        <DisplayName("DataFields")>
        Public Property DataFields As List(Of AlreLor.LogParser.InputFormats.DataFieldConfiguration)
            Get
                Return o.DataFields
            End Get
            Set(ByVal Value As List(Of AlreLor.LogParser.InputFormats.DataFieldConfiguration))
                o.DataFields = Value
            End Set
        End Property
        ''' <summary>
        ''' Set independently of IncludeFullRecord. This wrapper lets both flags be on at once and
        ''' leaves their combined effect to RegularExpressionEnhanced.
        ''' </summary>
        <Category("2. Record fields")>
        <Description("Adds Message text field to the output with the last field value and the rest of multi line message.")>
        Public Property IncludeMessage As Boolean
            Get
                Return o.IncludeMessage
            End Get
            Set(ByVal Value As Boolean)
                o.IncludeMessage = Value
            End Set
        End Property
        <Category("4. Error handling")>
        <Description("Ignore errors (set error fields to NULL). Set to TRUE when debugging RegEx configuration.")>
        Public Property IgnoreErrors As Boolean
            Get
                Return o.IgnoreErrors
            End Get
            Set(ByVal Value As Boolean)
                o.IgnoreErrors = Value
            End Set
        End Property
        ''' <summary>
        ''' This is the counterpart of NumberOfInvalidRecordsToAllow on RegexProperties under a
        ''' different name, with the same 0 default and, per the Description, -1 to ignore all. Code
        ''' that moves settings between the two wrappers has to map one name to the other.
        ''' </summary>
        <Category("4. Error handling")>
        <DefaultValue(0)>
        <Description("Allow some errors in the file. -1 to ignore all.")>
        Public Property InvalidRecordsToAllow As Int32
            Get
                Return o.InvalidRecordsToAllow
            End Get
            Set(ByVal Value As Int32)
                o.InvalidRecordsToAllow = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Wraps TextFileFullInput, another format object that is not a COM context. Its ConfigFile
    ''' default is "regexfileconfig.xml", not the "regexconfig.xml" used by RegexProperties, so the
    ''' two wrappers reset to different files.
    ''' </summary>
    Public Class TextFileInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As New TextFileFullInput
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 24
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        <Category("Format Properties")>
        <DefaultValue("regexfileconfig.xml")>
        <Description("Default value: regexfileconfig.xml. ")>
        <Editor(GetType(PropertyHelper_SelectFile), GetType(Drawing.Design.UITypeEditor))>
        Public Property ConfigFile As String
            Get
                Return o.ConfigFile
            End Get
            Set(ByVal Value As String)
                o.ConfigFile = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(False)>
        <Description("Default value: False. ")>
        Public Property ReplaceInvalidFieldsWithNull As Boolean
            Get
                Return o.ReplaceInvalidFieldsWithNull
            End Get
            Set(ByVal Value As Boolean)
                o.ReplaceInvalidFieldsWithNull = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0. ")>
        Public Property TextLinesToSkip As Integer
            Get
                Return o.TextLinesToSkip
            End Get
            Set(ByVal Value As Integer)
                o.TextLinesToSkip = Value
            End Set
        End Property
        ''' <summary>
        ''' Has a False default marker here, while the IncludeFullRecord on
        ''' RegularExpressionEnhancedProperties has none. Only this one can be reset from the grid.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(False)>
        <Description("Default value: False. ")>
        Public Property IncludeFullRecord As Boolean
            Get
                Return o.IncludeFullRecord
            End Get
            Set(ByVal Value As Boolean)
                o.IncludeFullRecord = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(65001)>
        <Description("Code page of the log files. Default is UTF-8 (65001).")>
        Public Property CodePage As Integer
            Get
                Return o.CodePage
            End Get
            Set(ByVal Value As Integer)
                o.CodePage = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Wraps the MSUtil text-line input context. Like the other COM-backed wrappers, it keeps the
    ''' context's own member names, so the grid shows names such as iCodepage and iCheckpoint
    ''' exactly as they are spelled.
    ''' </summary>
    Public Class TextLineInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As MSUtil.COMTextLineInputContextClass = New MSUtil.COMTextLineInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 15
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        ''' <summary>
        ''' The default marker is 0 here and on the other COM-backed wrappers, but 65001 on the
        ''' CodePage settings of the regex and text-file wrappers. The setting names differ as well,
        ''' so one value cannot be copied across by name.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property iCodepage As Integer
            Get
                Return o.iCodepage
            End Get
            Set(ByVal Value As Integer)
                o.iCodepage = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property recurse As Integer
            Get
                Return o.recurse
            End Get
            Set(ByVal Value As Integer)
                o.recurse = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(False)>
        <Description("Default value: False")>
        Public Property splitLongLines As Boolean
            Get
                Return o.splitLongLines
            End Get
            Set(ByVal Value As Boolean)
                o.splitLongLines = Value
            End Set
        End Property
        ''' <summary>
        ''' Edited through PropertyHelper_SaveFile, while the ConfigFile settings use
        ''' PropertyHelper_SelectFile. Whichever path the editor returns or the user types is passed
        ''' to the context unchanged, and Reset writes an empty string.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        <Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))>
        Public Property iCheckpoint As String
            Get
                Return o.iCheckpoint
            End Get
            Set(ByVal Value As String)
                o.iCheckpoint = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Exposes the same code page, recursion and checkpoint settings as the text-line wrapper,
    ''' minus splitLongLines. It still creates its own separate word-input context.
    ''' </summary>
    Public Class TextWordInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As MSUtil.COMTextWordInputContextClass = New MSUtil.COMTextWordInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 16
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property iCodepage As Integer
            Get
                Return o.iCodepage
            End Get
            Set(ByVal Value As Integer)
                o.iCodepage = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property recurse As Integer
            Get
                Return o.recurse
            End Get
            Set(ByVal Value As Integer)
                o.recurse = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        <Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))>
        Public Property iCheckpoint As String
            Get
                Return o.iCheckpoint
            End Get
            Set(ByVal Value As String)
                o.iCheckpoint = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Wraps the COM TSV input context. Every setter here lets an exception from the COM object
    ''' reach the grid.
    ''' </summary>
    Public Class TSVInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As MSUtil.COMTSVInputContextClass = New MSUtil.COMTSVInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 4
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        <Category("Format Properties")>
        <DefaultValue(1)>
        <Description("Default value: 1")>
        Public Property nSep As Integer
            Get
                Return o.nSep
            End Get
            Set(ByVal Value As Integer)
                o.nSep = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(False)>
        <Description("Default value: False")>
        Public Property fixedSep As Boolean
            Get
                Return o.fixedSep
            End Get
            Set(ByVal Value As Boolean)
                o.fixedSep = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property iCodepage As Integer
            Get
                Return o.iCodepage
            End Get
            Set(ByVal Value As Integer)
                o.iCodepage = Value
            End Set
        End Property
        ''' <summary>
        ''' The default marker here is 100, while the W3C wrapper's dtLines uses 10. The same
        ''' setting name therefore resets to different numbers depending on the wrapper.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(100)>
        <Description("Default value: 100")>
        Public Property dtLines As Integer
            Get
                Return o.dtLines
            End Get
            Set(ByVal Value As Integer)
                o.dtLines = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(True)>
        <Description("Default value: True")>
        Public Property headerRow As Boolean
            Get
                Return o.headerRow
            End Get
            Set(ByVal Value As Boolean)
                o.headerRow = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        Public Property iHeaderFile As String
            Get
                Return o.iHeaderFile
            End Get
            Set(ByVal Value As String)
                o.iHeaderFile = Value
            End Set
        End Property
        ''' <summary>
        ''' The default marker is -1. Any integer, negative or not, is forwarded, and what each
        ''' value selects is decided by the TSV context.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(-1)>
        <Description("Default value: -1")>
        Public Property nFields As Integer
            Get
                Return o.nFields
            End Get
            Set(ByVal Value As Integer)
                o.nFields = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property nSkipLines As Integer
            Get
                Return o.nSkipLines
            End Get
            Set(ByVal Value As Integer)
                o.nSkipLines = Value
            End Set
        End Property
        ''' <summary>
        ''' The single quotes belong to the default string itself. Reset writes 'tab' with its
        ''' quotes, and a value typed without them counts as changed.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("'tab'")>
        <Description("Default value: 'tab'")>
        Public Property iSeparator As String
            Get
                Return o.iSeparator
            End Get
            Set(ByVal Value As String)
                o.iSeparator = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        Public Property lineFilter As String
            Get
                Return o.lineFilter
            End Get
            Set(ByVal Value As String)
                o.lineFilter = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("yyyy-MM-dd hh:mm:ss")>
        <Description("Default value: yyyy-MM-dd hh:mm:ss")>
        Public Property iTsFormat As String
            Get
                Return o.iTsFormat
            End Get
            Set(ByVal Value As String)
                o.iTsFormat = Value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the iCheckpoint settings of the text-line, text-word and URLScan wrappers, this
        ''' one has no Editor. The grid offers only plain text entry for the path.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        Public Property iCheckpoint As String
            Get
                Return o.iCheckpoint
            End Get
            Set(ByVal Value As String)
                o.iCheckpoint = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Exposes a single setting, the checkpoint path. The rest of the URLScan context is reachable
    ''' only through LogParserObject.
    ''' </summary>
    Public Class URLScanLogInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As MSUtil.COMURLScanLogInputContextClass = New MSUtil.COMURLScanLogInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 17
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        <Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))>
        Public Property iCheckpoint As String
            Get
                Return o.iCheckpoint
            End Get
            Set(ByVal Value As String)
                o.iCheckpoint = Value
            End Set
        End Property
    End Class
    Public Class W3CInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As MSUtil.COMW3CInputContextClass = New MSUtil.COMW3CInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 5
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property iCodepage As Integer
            Get
                Return o.iCodepage
            End Get
            Set(ByVal Value As Integer)
                o.iCodepage = Value
            End Set
        End Property
        ''' <summary>
        ''' The default marker is 10 here but 100 on the TSV wrapper's dtLines. Any integer is
        ''' forwarded without a range check.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(10)>
        <Description("Default value: 10")>
        Public Property dtLines As Integer
            Get
                Return o.dtLines
            End Get
            Set(ByVal Value As Integer)
                o.dtLines = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(False)>
        <Description("Default value: False")>
        Public Property dQuotes As Boolean
            Get
                Return o.dQuotes
            End Get
            Set(ByVal Value As Boolean)
                o.dQuotes = Value
            End Set
        End Property
        ''' <summary>
        ''' As with the TSV separator, the quotes are part of the default string, so Reset writes
        ''' 'auto' with its quotes.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("'auto'")>
        <Description("Default value: 'auto'")>
        Public Property separator As String
            Get
                Return o.separator
            End Get
            Set(ByVal Value As String)
                o.separator = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Wraps the MSUtil XML input context. Its five string and integer settings are forwarded
    ''' unchanged and grouped under Format Properties.
    ''' </summary>
    Public Class XMLInputProperties : Inherits LogParserFormatPropertiesBase
        Private o As MSUtil.COMXMLInputContextClass = New MSUtil.COMXMLInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 18
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                Return LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
            End Get
        End Property
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        Public Property rootXPath As String
            Get
                Return o.rootXPath
            End Get
            Set(ByVal Value As String)
                o.rootXPath = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("Auto")>
        <Description("Default value: Auto")>
        Public Property fMode As String
            Get
                Return o.fMode
            End Get
            Set(ByVal Value As String)
                o.fMode = Value
            End Set
        End Property
        ''' <summary>
        ''' This marker differs from the TSV iTsFormat default at the character between date and
        ''' time. Each wrapper's Reset writes its own string exactly, and the context interprets the
        ''' pattern.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("yyyy-MM-dd?hh:mm:ss")>
        <Description("Default value: yyyy-MM-dd?hh:mm:ss")>
        Public Property iTsFormat As String
            Get
                Return o.iTsFormat
            End Get
            Set(ByVal Value As String)
                o.iTsFormat = Value
            End Set
        End Property
        ''' <summary>
        ''' The default marker is -1. The setter forwards any integer unchanged, leaving its meaning
        ''' and valid range to the XML context.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue(-1)>
        <Description("Default value: -1")>
        Public Property dtNodes As Integer
            Get
                Return o.dtNodes
            End Get
            Set(ByVal Value As Integer)
                o.dtNodes = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("Compact")>
        <Description("Default value: Compact")>
        Public Property fNames As String
            Get
                Return o.fNames
            End Get
            Set(ByVal Value As String)
                o.fNames = Value
            End Set
        End Property
    End Class
End Namespace
