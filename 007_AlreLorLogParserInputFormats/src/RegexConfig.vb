Imports System.Xml.Serialization

''' <summary>
''' The regex reader configuration file: &lt;config&gt;&lt;regex&gt;...&lt;/regex&gt;&lt;fields&gt;&lt;field name="" type="" format=""/&gt;...&lt;/fields&gt;&lt;/config&gt;.
''' </summary>
<XmlRoot("config")>
Public Class RegexConfig
    Public Property regex As String
    Public Property fields As configFields
End Class

Public Class configFields
    ''' <summary>
    ''' Each field element sits directly under fields, with no extra wrapper element.
    ''' </summary>
    <XmlElement("field")>
    Public Property field As configFieldsField()
End Class

Public Class configFieldsField
    <XmlAttribute> Public Property name As String
    <XmlAttribute> Public Property type As configFieldsFieldType
    <XmlAttribute> Public Property format As String
End Class

''' <summary>
''' The type attribute must hold one of these names. The values run from 0, unlike FieldType's 1 to
''' 4.
''' </summary>
Public Enum configFieldsFieldType
    [Integer]
    Real
    [String]
    Timestamp
End Enum
