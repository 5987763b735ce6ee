' Wraps Log Parser input-format COM objects as classes that a PropertyGrid can edit, built on the
' shared LogParserFormatPropertiesBase. ADSInputProperties creates its COM context when it is
' constructed. Every property get and set passes straight through to that context, so edits in the
' grid change the object that LogParserObject returns. COMInputProperties starts with no object,
' and setting ComInputPluginClassID is what creates one. Until then its LogParserObject is
' Nothing. Both classes report the input direction and a fixed format type code.
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports AlreLor.WinForms.PropertyGrid
Imports MSUtil

Namespace LogParserFormatsProperties

#Region "Input Formats"

    Public Class ADSInputProperties : Inherits LogParserFormatPropertiesBase
        ''' <summary>
        ''' Created with the instance and never replaced; each format property below reads and
        ''' writes this object directly and keeps no value of its own.
        ''' </summary>
        Private m_LpObj As New COMADSInputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' Fixed code for this format, overriding the base member; COMInputProperties
                ' returns a different code.
                Return 2
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.InputFormat
            End Get
        End Property
        ''' <summary>
        ''' Hidden from the grid, so the raw COM object is reached only in code, while its settings
        ''' appear as the typed properties below.
        ''' </summary>
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return m_LpObj
            End Get
        End Property
        ''' <summary>
        ''' The DefaultValue attributes let the grid tell changed values from defaults and offer
        ''' Reset; the Description text repeats the same default.
        ''' </summary>
        <Description("Default value: ")>
        <Category("Format Properties")>
        <DefaultValue("")>
        Public Property objClass() As String
            Get
                Return m_LpObj.objClass
            End Get
            Set(ByVal Value As String)
                m_LpObj.objClass = Value
            End Set
        End Property
        <Description("Default value: ")>
        <Category("Format Properties")>
        <DefaultValue("")>
        Public Property username() As String
            Get
                Return m_LpObj.username
            End Get
            Set(ByVal Value As String)
                m_LpObj.username = Value
            End Set
        End Property
        <Description("Default value: ")>
        <Category("Format Properties")>
        <DefaultValue("")>
        Public Property password() As String
            Get
                Return m_LpObj.password
            End Get
            Set(ByVal Value As String)
                m_LpObj.password = Value
            End Set
        End Property
        <Description("Default value: -1")>
        <Category("Format Properties")>
        <DefaultValue(-1)>
        Public Property recurse() As Integer
            Get
                Return m_LpObj.recurse
            End Get
            Set(ByVal Value As Integer)
                m_LpObj.recurse = Value
            End Set
        End Property
        <Description("Default value: |")>
        <Category("Format Properties")>
        <DefaultValue("|")>
        Public Property multiValuedSep() As String
            Get
                Return m_LpObj.multiValuedSep
            End Get
            Set(ByVal Value As String)
                m_LpObj.multiValuedSep = Value
            End Set
        End Property
        <Description("Default value: True")>
        <Category("Format Properties")>
        <DefaultValue(True)>
        Public Property ignoreDSErrors() As Boolean
            Get
                Return m_LpObj.ignoreDSErrors
            End Get
            Set(ByVal Value As Boolean)
                m_LpObj.ignoreDSErrors = Value
            End Set
        End Property
        <Description("Default value: False")>
        <Category("Format Properties")>
        <DefaultValue(False)>
        Public Property parseBinary() As Boolean
            Get
                Return m_LpObj.parseBinary
            End Get
            Set(ByVal Value As Boolean)
                m_LpObj.parseBinary = Value
            End Set
        End Property
        <Description("Default value: HEX")>
        <Category("Format Properties")>
        <DefaultValue("HEX")>
        Public Property binaryFormat() As String
            Get
                Return m_LpObj.binaryFormat
            End Get
            Set(ByVal Value As String)
                m_LpObj.binaryFormat = Value
            End Set
        End Property
    End Class

    Public Class COMInputProperties : Inherits LogParserFormatPropertiesBase
        ''' <summary>
        ''' Stays Nothing until ComInputPluginClassID is set, so callers of LogParserObject must
        ''' allow for a missing object.
        ''' </summary>
        Private m_LpObj As Object = Nothing
        Private m_ComInputPluginClassID As String = ""
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                Return 36
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
            Get
                Return LogParserFormatDirection.InputFormat
            End Get
        End Property
        ''' <summary>
        ''' Unlike the ADS class, this object is shown in the grid and expanded through the
        ''' converter in the attribute, because the field is typed Object and has no typed wrapper
        ''' properties here.
        ''' </summary>
        <Browsable(True)>
        <TypeConverter(GetType(PropertyHelper_TypeExpander))>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject() As Object
            Get
                Return m_LpObj
            End Get
        End Property
        ''' <summary>
        ''' RefreshProperties.All makes the grid re-read every property after a set, so the expanded
        ''' LogParserObject shows the newly created object.
        ''' </summary>
        <Category("General Properties")>
        <RefreshProperties(RefreshProperties.All)>
        Public Property ComInputPluginClassID() As String
            Get
                Return m_ComInputPluginClassID
            End Get
            Set(ByVal value As String)
                Dim m_guid As New Guid
                ' A value that parses as a GUID is treated as a CLSID; anything else goes to
                ' CreateObject as a ProgID on the local machine.
                If Guid.TryParse(value, m_guid) Then
                    m_LpObj = Activator.CreateInstance(Type.GetTypeFromCLSID(m_guid))
                Else
                    m_LpObj = CreateObject(value, "")
                End If
                ' Stored only after creation succeeds; if either creation call throws, the
                ' previous ID and object both stay unchanged.
                m_ComInputPluginClassID = value
            End Set
        End Property
    End Class

#End Region

End Namespace
