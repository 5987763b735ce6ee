''' <summary>
''' Field holds a field's name, type, format and current value. It accepts either a FieldType or a
''' configFieldsFieldType, which it maps onto FieldType. DataFieldConfiguration is the
''' XML-attribute, property-grid form of a field definition, holding a name, a configured type and a
''' timestamp format.
''' </summary>
Class Field

    Sub New(name As String, type As FieldType, format As String)
        _name = name
        _type = type
        _format = format
    End Sub
    ''' <summary>
    ''' The type goes through the ConfigType setter, which turns it into the matching FieldType.
    ''' </summary>
    Sub New(name As String, type As configFieldsFieldType, format As String)
        _name = name
        ConfigType = type
        _format = format
    End Sub

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Private _type As FieldType
    Public Property Type() As FieldType
        Get
            Return _type
        End Get
        Set(ByVal Value As FieldType)
            _type = Value
        End Set
    End Property
    Public ReadOnly Property TypeName() As String
        Get
            ' The "G" format gives the enum member's name, or its number if no member matches.
            Return _type.ToString("G")
        End Get

    End Property

    Public WriteOnly Property ConfigType() As configFieldsFieldType
        Set(value As configFieldsFieldType)
            ' A value outside these four cases leaves _type unchanged. From the constructor, that
            ' means it keeps FieldType's default value.
            Select Case value
                Case configFieldsFieldType.Integer
                    _type = FieldType.Integer
                Case configFieldsFieldType.Real
                    _type = FieldType.Real
                Case configFieldsFieldType.String
                    _type = FieldType.String
                Case configFieldsFieldType.Timestamp
                    _type = FieldType.Timestamp
            End Select
        End Set
    End Property

    Public ReadOnly Property TypeNumber() As Integer
        Get
            ' The number behind the enum value, matching the Integer field-type codes used by the
            ' context interfaces.
            Return CType(_type, Integer)
        End Get

    End Property

    Private _value As Object
    Public Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal Value As Object)
            _value = Value
        End Set
    End Property

    Private _format As String
    Public Property Format() As String
        Get
            Return _format
        End Get
        Set(ByVal Value As String)
            _format = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Lines are joined with a bare LF, not CRLF.
        Return String.Format("Name: {0}" & vbLf & "Type: {1}" & vbLf & "Format: {2}", _name, _type.ToString("G"), _format)
    End Function
End Class

<System.ComponentModel.DisplayName("Data Field")>
Public Class DataFieldConfiguration

    Public Sub New()
        'if inteded for use in property grid, need to set a unique property name
        name = "DataField" + System.Guid.NewGuid().ToString("N").Substring(0, 3).ToUpper()
    End Sub

    ''' <summary>
    ''' Each of these properties is written as an XML attribute of the field element, not as a child
    ''' element.
    ''' </summary>
    <Xml.Serialization.XmlAttribute>
    <System.ComponentModel.DisplayName("Field Name")>
    Public Property name As String
    <Xml.Serialization.XmlAttribute>
    <System.ComponentModel.DisplayName("Field Type")>
    Public Property type As configFieldsFieldType
    <Xml.Serialization.XmlAttribute>
    <System.ComponentModel.DisplayName("Timestamp Format")>
    Public Property format As String
End Class
