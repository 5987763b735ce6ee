' Presents the settings of one MSUtil chart output context in a Windows Forms PropertyGrid, as the
' output-direction implementation of LogParserFormatPropertiesBase. The context is created along
' with the wrapper and kept for the wrapper's whole life. Each public property reads from it or
' writes to it directly, so the grid always shows the context's current state and nothing is
' cached here. Callers get the configured context through LogParserObject and tell the format
' apart through FormatType and LpDirection.
Option Explicit On 
Imports System.ComponentModel
Imports AlreLor.WinForms.PropertyGrid

Namespace LogParserFormatsProperties
    Public Class ChartOutputProperties : Inherits LogParserFormatPropertiesBase
        ''' <summary>
        ''' The field initializer creates this context, so each ChartOutputProperties instance owns
        ''' a separate one from construction on. Nothing here reassigns the reference.
        ''' </summary>
        Private o As MSUtil.COMChartOutputContextClass = New MSUtil.COMChartOutputContextClass
        Public Overrides ReadOnly Property FormatType As Integer
            Get
                ' A fixed code that identifies this format to users of the base class. No setting
                ' below changes it.
                Return 9
            End Get
        End Property
        Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
            Get
                ' Marks this wrapper as an output format. The input-format wrappers return
                ' InputFormat instead.
                Return LogParserFormatDirection.OutputFormat
            End Get
        End Property
        ''' <summary>
        ''' Browsable(False) keeps the raw context out of the grid, so only code can reach it. While
        ''' the property is hidden, its Category has no visible effect.
        ''' </summary>
        <Browsable(False)>
        <Category("General Properties")>
        Public Overrides ReadOnly Property LogParserObject As Object
            Get
                Return o
            End Get
        End Property
        ''' <summary>
        ''' DefaultValue does not set the starting value, which comes from the context. The grid
        ''' only compares against it: it shows a different value in bold and offers Reset, which
        ''' writes "Line" back through the setter.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("Line")>
        <Description("Default value: Line")>
        Public Property chartType As String
            Get
                Return o.chartType
            End Get
            Set(ByVal Value As String)
                ' The string goes to the context unchanged. Nothing here checks it, so the context
                ' alone decides whether to accept a chart type.
                o.chartType = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("AUTO")>
        <Description("Default value: AUTO")>
        Public Property categories As String
            Get
                Return o.categories
            End Get
            Set(ByVal Value As String)
                o.categories = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(0)>
        <Description("Default value: 0")>
        Public Property maxCategoryLabels As Integer
            Get
                Return o.maxCategoryLabels
            End Get
            Set(ByVal Value As Integer)
                o.maxCategoryLabels = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("AUTO")>
        <Description("Default value: AUTO")>
        Public Property legend As String
            Get
                Return o.legend
            End Get
            Set(ByVal Value As String)
                o.legend = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("AUTO")>
        <Description("Default value: AUTO")>
        Public Property values As String
            Get
                Return o.values
            End Get
            Set(ByVal Value As String)
                o.values = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("640x480")>
        <Description("Default value: 640x480")>
        Public Property groupSize As String
            Get
                Return o.groupSize
            End Get
            Set(ByVal Value As String)
                o.groupSize = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("AUTO")>
        <Description("Default value: AUTO")>
        Public Property fileType As String
            Get
                Return o.fileType
            End Get
            Set(ByVal Value As String)
                o.fileType = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("")>
        <Description("Default value: ")>
        Public Property config As String
            Get
                Return o.config
            End Get
            Set(ByVal Value As String)
                o.config = Value
            End Set
        End Property
        ''' <summary>
        ''' The DefaultValue comparison is an exact string match. "Auto" here and "AUTO" on the
        ''' other settings are different markers, so a title that differs only in case shows as
        ''' changed.
        ''' </summary>
        <Category("Format Properties")>
        <DefaultValue("Auto")>
        <Description("Default value: Auto")>
        Public Property chartTitle As String
            Get
                Return o.chartTitle
            End Get
            Set(ByVal Value As String)
                o.chartTitle = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue("yyyy-MM-dd hh:mm:ss")>
        <Description("Default value: yyyy-MM-dd hh:mm:ss")>
        Public Property oTsFormat As String
            Get
                Return o.oTsFormat
            End Get
            Set(ByVal Value As String)
                o.oTsFormat = Value
            End Set
        End Property
        <Category("Format Properties")>
        <DefaultValue(False)>
        <Description("Default value: False")>
        Public Property view As Boolean
            Get
                Return o.view
            End Get
            Set(ByVal Value As Boolean)
                o.view = Value
            End Set
        End Property
    End Class
End Namespace
