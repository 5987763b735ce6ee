' Wraps the Log Parser COM output-context objects from MSUTIL so that each output format's
' settings can be edited as ordinary .NET properties. The ComponentModel attributes on those
' properties drive a PropertyGrid. Each class creates its own COM context when it is constructed
' and forwards property gets and sets to it. It hands the same instance out through
' LogParserObject, so whatever the grid edits is already on the object the caller receives.
' FormatType and LpDirection give each wrapper a numeric code and mark it as an output format.
' Several Boolean settings, plus the CSV quote mode, are also mirrored in private fields that
' their getters read instead of the COM object.
Imports System.ComponentModel

Namespace LogParserFormatsProperties

    ''' <summary>
    ''' Settings for the CSV output context. headers, tabs, timestamp format, codepage and file mode
    ''' are read straight from the COM object, while oDQuotes is answered from a private copy.
    ''' </summary>
    Public Class CSVOutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' Created together with the wrapper, so each CSVOutputProperties owns a separate COM
        ''' context and settings never carry over between instances. LogParserObject returns this
        ''' same reference.
        ''' </summary>
        Private o As MSUTIL.COMCSVOutputContextClass = New MSUTIL.COMCSVOutputContextClass()
        ''' <summary>
        ''' Shadow of the quote setting, initialized to the same AUTO as its DefaultValue. The
        ''' getter reads this field, so until oDQuotes is set through this class the grid shows
        ''' AUTO, whatever the COM object itself starts with. A change made directly on
        ''' LogParserObject is not reflected here.
        ''' </summary>
        Private m_oDQuotes As Object = "AUTO"

        'headers                 As Object  - default: AUTO  
        'oDQuotes                As Object  - default: AUTO  
        'tabs                    As Boolean - default: False  
        'oTsFormat               As String  - default: yyyy-MM-dd hh:mm:ss  
        'oCodepage               As Integer - default: 0  
        'fileMode                As Integer - default: 1  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Numeric code for this wrapper. The classes in this file return 1 through 8 and
                ' 10, each value used by one class only.
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Every wrapper in this file reports OutputFormat here, which puts all of them on the
        ''' output side of LogParserFormatDirection.
        ''' </summary>
        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        ''' <summary>
        ''' Browsable(False) hides the raw COM object from the grid, leaving only the typed settings
        ''' below editable there. While the property is hidden, its Category has no visible effect.
        ''' </summary>
        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' DefaultValue only tells the grid which value to show as unmodified and what Reset
        ''' restores; it assigns nothing, and the starting value is whatever the COM context holds.
        ''' Typed as Object, so values pass through without conversion.
        ''' </summary>
        <DefaultValue("AUTO"), Description("Default value: AUTO"), Category("Format Properties")>
        Public Property headers() As Object
            Get
                Return o.headers
            End Get
            Set(ByVal Value As Object)
                o.headers = Value
            End Set
        End Property

        <DefaultValue("AUTO"), Description("Default value: AUTO"), Category("Format Properties")>
        Public Property oDQuotes() As Object
            Get
                Return m_oDQuotes
            End Get
            Set(ByVal Value As Object)
                ' COM first, field second: if the COM assignment throws, m_oDQuotes keeps its old
                ' value, so the getter keeps reporting the last value the COM object accepted.
                o.oDQuotes = Value
                m_oDQuotes = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property tabs() As Boolean
            Get
                Return o.tabs
            End Get
            Set(ByVal Value As Boolean)
                o.tabs = Value
            End Set
        End Property

        <DefaultValue("yyyy-MM-dd hh:mm:ss"), Description("Default value: yyyy-MM-dd hh:mm:ss"), Category("Format Properties")>
        Public Property oTsFormat() As String
            Get
                Return o.oTsFormat
            End Get
            Set(ByVal Value As String)
                o.oTsFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' Zero is the grid's unmodified codepage here. XMLOutputProperties declares -1 instead, so
        ''' the same property name does not share one default across formats.
        ''' </summary>
        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property

        ''' <summary>
        ''' Passed through unchanged with no range check. An out-of-range mode number is only
        ''' rejected, if at all, by the COM object.
        ''' </summary>
        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property fileMode() As Integer
            Get
                Return o.fileMode
            End Get
            Set(ByVal Value As Integer)
                o.fileMode = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Smallest wrapper in the file: three integer settings, read and written directly on the COM
    ''' context with no shadow fields. The grid therefore always shows the COM object's current
    ''' values.
    ''' </summary>
    Public Class IISOutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' A separate COM context per wrapper instance, returned as is by LogParserObject.
        ''' </summary>
        Private o As MSUTIL.COMIISOutputContextClass = New MSUTIL.COMIISOutputContextClass()

        'rtp           As Integer - default: 10  
        'oCodepage     As Integer - default: 0  
        'fileMode      As Integer - default: 1  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 2 identifies this wrapper among the format classes here.
                Return 2
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the grid like the other wrappers' COM objects; callers read it to get the
        ''' configured context.
        ''' </summary>
        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' Handed straight to the COM property; the grid marks 10 as the unmodified value.
        ''' </summary>
        <DefaultValue(10), Description("Default value: 10"), Category("Format Properties")>
        Public Property rtp() As Integer
            Get
                Return o.rtp
            End Get
            Set(ByVal Value As Integer)
                o.rtp = Value
            End Set
        End Property

        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property

        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property fileMode() As Integer
            Get
                Return o.fileMode
            End Get
            Set(ByVal Value As Integer)
                o.fileMode = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Native output settings. spaceCol and rAlign go through shadow fields, while headers, rtp,
    ''' colSep, direct, codepage and file mode are read from the COM context on every get.
    ''' </summary>
    Public Class NativeOutputProperties
        Inherits LogParserFormatPropertiesBase

        Private o As MSUTIL.COMNativeOutputContextClass = New MSUTIL.COMNativeOutputContextClass()
        ''' <summary>
        ''' Shadow copies start at True and False, matching their DefaultValue attributes, so a
        ''' freshly created wrapper shows both as unmodified in the grid.
        ''' </summary>
        Private m_spaceCol As Boolean = True
        Private m_rAlign As Boolean = False

        'headers    As Boolean - default: True  
        'rtp        As Integer - default: 10  
        'spaceCol   As Boolean - default: True  
        'rAlign     As Boolean - default: False  
        'colSep     As String  - default: ' '  
        'direct     As Boolean - default: False  
        'oCodepage  As Integer - default: 0  
        'fileMode   As Integer - default: 1  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 10 sits out of sequence with the other classes, so codes cannot be inferred
                ' from class order.
                Return 10
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' Boolean here, unlike the CSV (Object) and TSV (String) wrappers, so the grid offers only
        ''' True and False for this format's headers.
        ''' </summary>
        <DefaultValue(True), Description("Default value: True"), Category("Format Properties")>
        Public Property headers() As Boolean
            Get
                Return o.headers
            End Get
            Set(ByVal Value As Boolean)
                o.headers = Value
            End Set
        End Property

        <DefaultValue(10), Description("Default value: 10"), Category("Format Properties")>
        Public Property rtp() As Integer
            Get
                Return o.rtp
            End Get
            Set(ByVal Value As Integer)
                o.rtp = Value
            End Set
        End Property

        <DefaultValue(True), Description("Default value: True"), Category("Format Properties")>
        Public Property spaceCol() As Boolean
            Get
                ' Answered from m_spaceCol. The setter writes both stores, COM first, so they only
                ' diverge if the COM object is changed through LogParserObject.
                Return m_spaceCol
            End Get
            Set(ByVal Value As Boolean)
                o.spaceCol = Value
                m_spaceCol = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property rAlign() As Boolean
            Get
                ' Same shadow pattern as spaceCol: the grid sees the last value set through this
                ' wrapper, starting at False.
                Return m_rAlign
            End Get
            Set(ByVal Value As Boolean)
                o.rAlign = Value
                m_rAlign = Value
            End Set
        End Property

        ''' <summary>
        ''' The default text includes the single quotes, so the grid treats the three-character
        ''' string ' ' with quotes as unmodified. A bare space typed in shows as changed.
        ''' </summary>
        <DefaultValue("' '"), Description("Default value: ' '"), Category("Format Properties")>
        Public Property colSep() As String
            Get
                Return o.colSep
            End Get
            Set(ByVal Value As String)
                o.colSep = Value
            End Set
        End Property

        ''' <summary>
        ''' Read back from the COM object rather than a shadow, so the grid reflects the COM
        ''' object's own initial value.
        ''' </summary>
        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property direct() As Boolean
            Get
                Return o.direct
            End Get
            Set(ByVal Value As Boolean)
                o.direct = Value
            End Set
        End Property

        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property

        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property fileMode() As Integer
            Get
                Return o.fileMode
            End Get
            Set(ByVal Value As Integer)
                o.fileMode = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' SQL output settings: connection details, table-handling flags and sizes, all forwarded to
    ''' the COM context. The five Boolean flags are answered from shadow fields initialized to the
    ''' same values as their DefaultValue attributes.
    ''' </summary>
    Public Class SQLOutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' One COM context per wrapper; the connection settings below all land on this instance.
        ''' </summary>
        Private o As MSUTIL.COMSQLOutputContextClass = New MSUTIL.COMSQLOutputContextClass()
        Private m_createTable As Boolean = False
        Private m_clearTable As Boolean = False
        Private m_fixColNames As Boolean = True
        Private m_ignoreMinWarns As Boolean = True
        Private m_ignoreIdCols As Boolean = False

        'oConnString           As String   - default:  
        'dsn                   As String   - default:  
        'server                As String   - default: .  
        'driver                As String   - default: SQL Server  
        'database              As String   - default:  
        'username              As String   - default:  
        'password              As String   - default:  
        'createTable           As Boolean  - default: False  
        'clearTable            As Boolean  - default: False  
        'fixColNames           As Boolean  - default: True  
        'maxStrFieldLen        As Integer  - default: 255  
        'transactionRowCount   As Integer  - default: 0  
        'ignoreMinWarns        As Boolean  - default: True  
        'ignoreIdCols          As Boolean  - default: False  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 3 for this wrapper.
                Return 3
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        <Browsable(False)>
        <Category("General Properties4")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' An empty string is the unmodified value. Nothing here checks that oConnString, dsn,
        ''' server and the other connection fields agree with each other; each is handed to the COM
        ''' object as typed.
        ''' </summary>
        <DefaultValue(""), Description("Default value: "), Category("Format Properties")>
        Public Property oConnString() As String
            Get
                Return o.oConnString
            End Get
            Set(ByVal Value As String)
                o.oConnString = Value
            End Set
        End Property

        <DefaultValue(""), Description("Default value: "), Category("Format Properties")>
        Public Property dsn() As String
            Get
                Return o.dsn
            End Get
            Set(ByVal Value As String)
                o.dsn = Value
            End Set
        End Property

        <DefaultValue("."), Description("Default value: ."), Category("Format Properties")>
        Public Property server() As String
            Get
                Return o.server
            End Get
            Set(ByVal Value As String)
                o.server = Value
            End Set
        End Property

        <DefaultValue("SQL Server"), Description("Default value: SQL Server"), Category("Format Properties")>
        Public Property driver() As String
            Get
                Return o.driver
            End Get
            Set(ByVal Value As String)
                o.driver = Value
            End Set
        End Property

        <DefaultValue(""), Description("Default value: "), Category("Format Properties")>
        Public Property database() As String
            Get
                Return o.database
            End Get
            Set(ByVal Value As String)
                o.database = Value
            End Set
        End Property

        <DefaultValue(""), Description("Default value: "), Category("Format Properties")>
        Public Property username() As String
            Get
                Return o.username
            End Get
            Set(ByVal Value As String)
                o.username = Value
            End Set
        End Property

        <DefaultValue(""), Description("Default value: "), Category("Format Properties")>
        Public Property password() As String
            Get
                Return o.password
            End Get
            Set(ByVal Value As String)
                o.password = Value
            End Set
        End Property

        ''' <summary>
        ''' Shadowed like the other SQL flags: reading it reports the last value set through this
        ''' wrapper, starting at False.
        ''' </summary>
        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property createTable() As Boolean
            Get
                Return m_createTable
            End Get
            Set(ByVal Value As Boolean)
                o.createTable = Value
                m_createTable = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property clearTable() As Boolean
            Get
                Return m_clearTable
            End Get
            Set(ByVal Value As Boolean)
                o.clearTable = Value
                m_clearTable = Value
            End Set
        End Property

        ''' <summary>
        ''' The shadow starts at True, so a new wrapper reports True here even before anything is
        ''' written to the COM object.
        ''' </summary>
        <DefaultValue(True), Description("Default value: True"), Category("Format Properties")>
        Public Property fixColNames() As Boolean
            Get
                Return m_fixColNames
            End Get
            Set(ByVal Value As Boolean)
                o.fixColNames = Value
                m_fixColNames = Value
            End Set
        End Property

        ''' <summary>
        ''' Passed through unchecked; 255 is the value the grid treats as unmodified.
        ''' </summary>
        <DefaultValue(255), Description("Default value: 255"), Category("Format Properties")>
        Public Property maxStrFieldLen() As Integer
            Get
                Return o.maxStrFieldLen
            End Get
            Set(ByVal Value As Integer)
                o.maxStrFieldLen = Value
            End Set
        End Property

        ''' <summary>
        ''' Zero is the grid's unmodified value. Any integer, negative included, reaches the COM
        ''' object unchanged.
        ''' </summary>
        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property transactionRowCount() As Integer
            Get
                Return o.transactionRowCount
            End Get
            Set(ByVal Value As Integer)
                o.transactionRowCount = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts True in the shadow field, matching its DefaultValue, and is kept in step by
        ''' writing both stores in the setter.
        ''' </summary>
        <DefaultValue(True), Description("Default value: True"), Category("Format Properties")>
        Public Property ignoreMinWarns() As Boolean
            Get
                Return m_ignoreMinWarns
            End Get
            Set(ByVal Value As Boolean)
                o.ignoreMinWarns = Value
                m_ignoreMinWarns = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property ignoreIdCols() As Boolean
            Get
                Return m_ignoreIdCols
            End Get
            Set(ByVal Value As Boolean)
                o.ignoreIdCols = Value
                m_ignoreIdCols = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Syslog output settings. The strings and integers are read from the COM context, the two
    ''' Boolean flags from shadow fields, and conf carries a custom grid editor.
    ''' </summary>
    Public Class SYSLOGOutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' A fresh COM context for each wrapper instance.
        ''' </summary>
        Private o As MSUTIL.COMSYSLOGOutputContextClass = New MSUTIL.COMSYSLOGOutputContextClass()
        ''' <summary>
        ''' Both shadows start False, matching their DefaultValue attributes.
        ''' </summary>
        Private m_ignoreDspchErrs As Boolean = False
        Private m_discardOversized As Boolean = False

        'conf                As String   - default:  
        'severity            As String   - default: info  
        'facility            As String   - default: user  
        'oTsFormat           As String   - default: MMM dp hh:mm:ss  
        'hostName            As String   - default: localhost  
        'processName         As String   - default: LogParser:  
        'separator           As String   - default: 'space'  
        'maxPacketSize       As Integer  - default: 1024  
        'protocol            As String   - default: UDP  
        'sourcePort          As Integer  - default: 0  
        'ignoreDspchErrs     As Boolean  - default: False  
        'discardOversized    As Boolean  - default: False  
        'oCodepage           As Integer  - default: 0  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 4 for this wrapper.
                Return 4
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' The Editor attribute attaches PropertyHelper_SelectFile as the grid's UITypeEditor for
        ''' this string. The value stored is still just the string the editor returns, written to
        ''' the COM object unchanged.
        ''' </summary>
        <DefaultValue(""), Description("Default value: "), Category("Format Properties"), Editor(GetType(AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFile), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property conf() As String
            Get
                Return o.conf
            End Get
            Set(ByVal Value As String)
                o.conf = Value
            End Set
        End Property

        <DefaultValue("info"), Description("Default value: info"), Category("Format Properties")>
        Public Property severity() As String
            Get
                Return o.severity
            End Get
            Set(ByVal Value As String)
                o.severity = Value
            End Set
        End Property

        <DefaultValue("user"), Description("Default value: user"), Category("Format Properties")>
        Public Property facility() As String
            Get
                Return o.facility
            End Get
            Set(ByVal Value As String)
                o.facility = Value
            End Set
        End Property

        ''' <summary>
        ''' This default differs from the CSV and TSV timestamp defaults. Each class declares its
        ''' own DefaultValue, so the unmodified marker is per format.
        ''' </summary>
        <DefaultValue("MMM dp hh:mm:ss"), Description("Default value: MMM dp hh:mm:ss"), Category("Format Properties")>
        Public Property oTsFormat() As String
            Get
                Return o.oTsFormat
            End Get
            Set(ByVal Value As String)
                o.oTsFormat = Value
            End Set
        End Property

        <DefaultValue("localhost"), Description("Default value: localhost"), Category("Format Properties")>
        Public Property hostName() As String
            Get
                Return o.hostName
            End Get
            Set(ByVal Value As String)
                o.hostName = Value
            End Set
        End Property

        <DefaultValue("LogParser:"), Description("Default value: LogParser:"), Category("Format Properties")>
        Public Property processName() As String
            Get
                Return o.processName
            End Get
            Set(ByVal Value As String)
                o.processName = Value
            End Set
        End Property

        ''' <summary>
        ''' The default text includes the quotes, so the literal 'space' with quotes, not a single
        ''' space character, is what the grid treats as unmodified.
        ''' </summary>
        <DefaultValue("'space'"), Description("Default value: 'space'"), Category("Format Properties")>
        Public Property separator() As String
            Get
                Return o.separator
            End Get
            Set(ByVal Value As String)
                o.separator = Value
            End Set
        End Property

        ''' <summary>
        ''' Forwarded without a bound check; 1024 is the grid's unmodified value.
        ''' </summary>
        <DefaultValue(1024), Description("Default value: 1024"), Category("Format Properties")>
        Public Property maxPacketSize() As Integer
            Get
                Return o.maxPacketSize
            End Get
            Set(ByVal Value As Integer)
                o.maxPacketSize = Value
            End Set
        End Property

        <DefaultValue("UDP"), Description("Default value: UDP"), Category("Format Properties")>
        Public Property protocol() As String
            Get
                Return o.protocol
            End Get
            Set(ByVal Value As String)
                o.protocol = Value
            End Set
        End Property

        ''' <summary>
        ''' Zero is the unmodified value; any integer reaches the COM object as given.
        ''' </summary>
        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property sourcePort() As Integer
            Get
                Return o.sourcePort
            End Get
            Set(ByVal Value As Integer)
                o.sourcePort = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property ignoreDspchErrs() As Boolean
            Get
                ' Reported from the shadow field, which only changes through this setter.
                Return m_ignoreDspchErrs
            End Get
            Set(ByVal Value As Boolean)
                o.ignoreDspchErrs = Value
                m_ignoreDspchErrs = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property discardOversized() As Boolean
            Get
                Return m_discardOversized
            End Get
            Set(ByVal Value As Boolean)
                o.discardOversized = Value
                m_discardOversized = Value
            End Set
        End Property

        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Template output settings. Three path strings use the file editor, noEmptyFile is shadowed,
    ''' and the rest are read from the COM context.
    ''' </summary>
    Public Class TemplateOutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' Owned by this wrapper and exposed unchanged through LogParserObject.
        ''' </summary>
        Private o As MSUTIL.COMTemplateOutputContextClass = New MSUTIL.COMTemplateOutputContextClass()
        ''' <summary>
        ''' Starts True, matching its DefaultValue, so the grid shows noEmptyFile as unmodified on a
        ''' new wrapper.
        ''' </summary>
        Private m_noEmptyFile As Boolean = True

        'tpl           As String   - default:  
        'tplHeader     As String   - default:  
        'tplFooter     As String   - default:  
        'noEmptyFile   As Boolean  - default: True  
        'fileMode      As Integer  - default: 1  
        'oCodepage     As Integer  - default: 0  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 5 for this wrapper.
                Return 5
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' Uses the same file editor as tplHeader and tplFooter; the chosen string is passed to the
        ''' COM object as is.
        ''' </summary>
        <DefaultValue(""), Description("Default value: "), Category("Format Properties"), Editor(GetType(AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFile), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property tpl() As String
            Get
                Return o.tpl
            End Get
            Set(ByVal Value As String)
                o.tpl = Value
            End Set
        End Property

        <DefaultValue(""), Description("Default value: "), Category("Format Properties"), Editor(GetType(AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFile), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property tplHeader() As String
            Get
                Return o.tplHeader
            End Get
            Set(ByVal Value As String)
                o.tplHeader = Value
            End Set
        End Property

        <DefaultValue(""), Description("Default value: "), Category("Format Properties"), Editor(GetType(AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFile), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property tplFooter() As String
            Get
                Return o.tplFooter
            End Get
            Set(ByVal Value As String)
                o.tplFooter = Value
            End Set
        End Property

        <DefaultValue(True), Description("Default value: True"), Category("Format Properties")>
        Public Property noEmptyFile() As Boolean
            Get
                ' Answered from m_noEmptyFile, not from the COM object.
                Return m_noEmptyFile
            End Get
            Set(ByVal Value As Boolean)
                o.noEmptyFile = Value
                m_noEmptyFile = Value
            End Set
        End Property

        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property fileMode() As Integer
            Get
                Return o.fileMode
            End Get
            Set(ByVal Value As Integer)
                o.fileMode = Value
            End Set
        End Property

        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' TSV output settings with no shadow fields; headers is the only getter in the file that
    ''' rewrites the value it reads.
    ''' </summary>
    Public Class TSVOutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' One COM context per wrapper, as in the other classes.
        ''' </summary>
        Private o As MSUTIL.COMTSVOutputContextClass = New MSUTIL.COMTSVOutputContextClass()

        'headers       As String   - default: AUTO  
        'oSeparator    As String   - default: 'tab'  
        'oTsFormat     As String   - default: yyyy-MM-dd hh:mm:ss  
        'oCodepage     As Integer  - default: 0  
        'fileMode      As Integer  - default: 1  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 6 for this wrapper.
                Return 6
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' Typed as String here, while CSV uses Object, so the getter turns whatever the COM object
        ''' holds into text for the grid.
        ''' </summary>
        <DefaultValue("AUTO"), Description("Default value: AUTO"), Category("Format Properties")>
        Public Property headers() As String
            Get
                ' If the COM object holds the Boolean True, ToString yields "True" and the grid
                ' shows ON; False likewise becomes OFF. The comparison is case-sensitive, so a
                ' lower-case "true" is not mapped.
                If o.headers.ToString = "True" Then
                    Return "ON"
                ElseIf o.headers.ToString = "False" Then
                    Return "OFF"
                Else
                    ' Any other value, such as AUTO, is returned as held.
                    Return o.headers
                End If
            End Get
            Set(ByVal Value As String)
                ' No reverse mapping: choosing ON in the grid writes the string ON, not a Boolean,
                ' so what is read back depends on how the COM object stores it.
                o.headers = Value
            End Set
        End Property

        ''' <summary>
        ''' As with the other separators, the quotes are part of the default text the grid compares
        ''' against.
        ''' </summary>
        <DefaultValue("'tab'"), Description("Default value: 'tab'"), Category("Format Properties")>
        Public Property oSeparator() As String
            Get
                Return o.oSeparator
            End Get
            Set(ByVal Value As String)
                o.oSeparator = Value
            End Set
        End Property

        <DefaultValue("yyyy-MM-dd hh:mm:ss"), Description("Default value: yyyy-MM-dd hh:mm:ss"), Category("Format Properties")>
        Public Property oTsFormat() As String
            Get
                Return o.oTsFormat
            End Get
            Set(ByVal Value As String)
                o.oTsFormat = Value
            End Set
        End Property

        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property

        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property fileMode() As Integer
            Get
                Return o.fileMode
            End Get
            Set(ByVal Value As Integer)
                o.fileMode = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' W3C output settings; oDQuotes and encodeDelim are shadowed, and the other four are read from
    ''' the COM context.
    ''' </summary>
    Public Class W3COutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' Created with the wrapper and returned by LogParserObject.
        ''' </summary>
        Private o As MSUTIL.COMW3COutputContextClass = New MSUTIL.COMW3COutputContextClass()
        ''' <summary>
        ''' Boolean here, whereas the CSV wrapper keeps oDQuotes as an Object defaulting to AUTO.
        ''' </summary>
        Private m_oDQuotes As Boolean = False
        Private m_encodeDelim As Boolean = False

        'rtp          As Integer - default: 10  
        'oCodepage    As Integer - default: 0  
        'oDQuotes     As Boolean - default: False  
        'oDirTime     As String  - default:  
        'encodeDelim  As Boolean - default: False  
        'fileMode     As Integer - default: 1  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 7 for this wrapper.
                Return 7
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        <DefaultValue(10), Description("Default value: 10"), Category("Format Properties")>
        Public Property rtp() As Integer
            Get
                Return o.rtp
            End Get
            Set(ByVal Value As Integer)
                o.rtp = Value
            End Set
        End Property

        <DefaultValue(0), Description("Default value: 0"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property oDQuotes() As Boolean
            Get
                ' Answered from the shadow, so it starts False regardless of the COM object's
                ' initial state.
                Return m_oDQuotes
            End Get
            Set(ByVal Value As Boolean)
                o.oDQuotes = Value
                m_oDQuotes = Value
            End Set
        End Property

        ''' <summary>
        ''' An empty string is the unmodified value; the text is forwarded unchanged.
        ''' </summary>
        <DefaultValue(""), Description("Default value: "), Category("Format Properties")>
        Public Property oDirTime() As String
            Get
                Return o.oDirTime
            End Get
            Set(ByVal Value As String)
                o.oDirTime = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property encodeDelim() As Boolean
            Get
                Return m_encodeDelim
            End Get
            Set(ByVal Value As Boolean)
                o.encodeDelim = Value
                m_encodeDelim = Value
            End Set
        End Property

        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property fileMode() As Integer
            Get
                Return o.fileMode
            End Get
            Set(ByVal Value As Integer)
                o.fileMode = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' XML output settings: element names, schema and layout options. noEmptyField and standAlone
    ''' are shadowed, the rest are read from the COM context.
    ''' </summary>
    Public Class XMLOutputProperties
        Inherits LogParserFormatPropertiesBase

        ''' <summary>
        ''' This wrapper's own COM context.
        ''' </summary>
        Private o As MSUTIL.COMXMLOutputContextClass = New MSUTIL.COMXMLOutputContextClass()
        ''' <summary>
        ''' The shadows start False and True, matching their DefaultValue attributes.
        ''' </summary>
        Private m_noEmptyField As Boolean = False
        Private m_standAlone As Boolean = True

        'structure     As Integer  - default: 1  
        'rootName      As String   - default: ROOT  
        'rowName       As String   - default: ROW  
        'fieldName     As String   - default: FIELD  
        'xslLink       As String   - default:  
        'schemaType    As Integer  - default: 1  
        'compact       As Boolean  - default: False  
        'noEmptyField  As Boolean  - default: False  
        'standAlone    As Boolean  - default: True  
        'fileMode      As Integer  - default: 1  
        'oCodepage     As Integer  - default: -1  

        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Code 8 for this wrapper.
                Return 8
            End Get
        End Property

        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property

        <Browsable(False)>
        <Category("General Properties")>
        Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return o
            End Get
        End Property

        ''' <summary>
        ''' The brackets are needed because Structure is a Visual Basic keyword; after the dot in
        ''' o.structure no escaping is required.
        ''' </summary>
        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property [structure]() As Integer
            Get
                Return o.structure
            End Get
            Set(ByVal Value As Integer)
                o.structure = Value
            End Set
        End Property

        <DefaultValue("ROOT"), Description("Default value: ROOT"), Category("Format Properties")>
        Public Property rootName() As String
            Get
                Return o.rootName
            End Get
            Set(ByVal Value As String)
                o.rootName = Value
            End Set
        End Property

        <DefaultValue("ROW"), Description("Default value: ROW"), Category("Format Properties")>
        Public Property rowName() As String
            Get
                Return o.rowName
            End Get
            Set(ByVal Value As String)
                o.rowName = Value
            End Set
        End Property

        <DefaultValue("FIELD"), Description("Default value: FIELD"), Category("Format Properties")>
        Public Property fieldName() As String
            Get
                Return o.fieldName
            End Get
            Set(ByVal Value As String)
                o.fieldName = Value
            End Set
        End Property

        ''' <summary>
        ''' File editor as on the template paths; an empty string is the unmodified value.
        ''' </summary>
        <DefaultValue(""), Description("Default value: "), Category("Format Properties"), Editor(GetType(AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFile), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property xslLink() As String
            Get
                Return o.xslLink
            End Get
            Set(ByVal Value As String)
                o.xslLink = Value
            End Set
        End Property

        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property schemaType() As Integer
            Get
                Return o.schemaType
            End Get
            Set(ByVal Value As Integer)
                o.schemaType = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property compact() As Boolean
            Get
                ' Read from the COM object, unlike the two shadowed flags that follow.
                Return o.compact
            End Get
            Set(ByVal Value As Boolean)
                o.compact = Value
            End Set
        End Property

        <DefaultValue(False), Description("Default value: False"), Category("Format Properties")>
        Public Property noEmptyField() As Boolean
            Get
                Return m_noEmptyField
            End Get
            Set(ByVal Value As Boolean)
                o.noEmptyField = Value
                m_noEmptyField = Value
            End Set
        End Property

        <DefaultValue(True), Description("Default value: True"), Category("Format Properties")>
        Public Property standAlone() As Boolean
            Get
                ' Answered from m_standAlone, which starts True.
                Return m_standAlone
            End Get
            Set(ByVal Value As Boolean)
                o.standAlone = Value
                m_standAlone = Value
            End Set
        End Property

        <DefaultValue(1), Description("Default value: 1"), Category("Format Properties")>
        Public Property fileMode() As Integer
            Get
                Return o.fileMode
            End Get
            Set(ByVal Value As Integer)
                o.fileMode = Value
            End Set
        End Property

        ''' <summary>
        ''' -1 is this format's unmodified codepage, unlike the 0 used by the other wrappers.
        ''' </summary>
        <DefaultValue(-1), Description("Default value: -1"), Category("Format Properties")>
        Public Property oCodepage() As Integer
            Get
                Return o.oCodepage
            End Get
            Set(ByVal Value As Integer)
                o.oCodepage = Value
            End Set
        End Property
    End Class
End Namespace
