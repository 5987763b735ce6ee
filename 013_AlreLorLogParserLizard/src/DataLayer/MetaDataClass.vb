' Stores layout, report and parameter strings plus advanced query properties as a metadata record,
' and lets YAXLib write its TabAppearance property through a custom serializer. The serializer
' uses the element form. On write, it serializes the AppearanceObject with the DevExpress XML
' serializer into a memory stream and puts the bytes in the element as Base64 text. On read, it
' decodes that text into a new AppearanceObject. A null appearance is written as an empty element,
' and an empty element reads back as Nothing, so both directions agree.
Imports DevExpress.Utils
Imports YAXLib

Namespace DataLayer
''' <summary>
''' Metadata class V35(initial value)
''' </summary>
<Serializable>
Public Class MetaDataClassV35

    Public Sub New()

    End Sub

    Public Property ChartLayout As String = ""

    Public Property GridLayout As String = ""

    Public Property DashboardLayout As String = ""

    Public Property AdvancedProperties As New LplQuries.AdvancedQueryProperties

    Public Property ReportFile As String = ""

    Public Property RunParameters As String = ""

    Public Property PivotGridLayoutFile As String = ""

    Public Property TreeMapLayoutFile As String = ""

    ''' <summary>
    ''' TabAppearance goes through AppearanceObjectYaxCustomSerializer, so it is stored as Base64
    ''' text inside its XML element rather than as nested members.
    ''' </summary>
    <YAXLib.YAXCustomSerializer(GetType(CustomObjectSerializaers.AppearanceObjectYaxCustomSerializer))>
    Public Property TabAppearance As DevExpress.Utils.AppearanceObject = Nothing

End Class

End Namespace

Namespace DataLayer.CustomObjectSerializaers

Class AppearanceObjectYaxCustomSerializer
    Implements YAXLib.ICustomSerializer(Of DevExpress.Utils.AppearanceObject)

    Public Function DeserializeFromAttribute(attrib As XAttribute) As AppearanceObject Implements ICustomSerializer(Of AppearanceObject).DeserializeFromAttribute
        Throw New NotImplementedException
    End Function

    Public Function DeserializeFromValue(value As String) As AppearanceObject Implements ICustomSerializer(Of AppearanceObject).DeserializeFromValue
        Throw New NotImplementedException
    End Function

    Public Sub SerializeToAttribute(objectToSerialize As AppearanceObject, attrToFill As XAttribute) Implements ICustomSerializer(Of AppearanceObject).SerializeToAttribute
        Throw New NotImplementedException
    End Sub

    Public Function SerializeToValue(objectToSerialize As AppearanceObject) As String Implements ICustomSerializer(Of AppearanceObject).SerializeToValue
        Throw New NotImplementedException
    End Function


    Public Function DeserializeFromElement(element As XElement) As AppearanceObject Implements ICustomSerializer(Of AppearanceObject).DeserializeFromElement
        ' Empty text is the marker that SerializeToElement writes for a null appearance. It maps
        ' back to Nothing instead of reaching the Base64 decoder.
        If String.IsNullOrEmpty(element.Value) Then Return Nothing
        Return GetAppearanceObject(element.Value)
    End Function

    Public Sub SerializeToElement(objectToSerialize As AppearanceObject, elemToFill As XElement) Implements ICustomSerializer(Of AppearanceObject).SerializeToElement
        If objectToSerialize Is Nothing Then
            elemToFill.Value = ""
            Exit Sub
        End If
        Dim s As String = GetAppearanceString(objectToSerialize)
        elemToFill.Value = s
    End Sub

    Private Function GetAppearanceString(objectToSerialize As AppearanceObject) As String
        Dim xtraSerializer As New DevExpress.Utils.Serializing.XmlXtraSerializer
        Using ms As New System.IO.MemoryStream
            ' The root name "Appearance" must match the one used in GetAppearanceObject, or the
            ' stored data will not be read back.
            xtraSerializer.SerializeObject(objectToSerialize, ms, "Appearance")
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function
    Private Function GetAppearanceObject(s As String) As AppearanceObject
        ' Deserialization fills an existing instance, so a fresh AppearanceObject is created first
        ' and returned after the stream is read.
        Dim objectToSerialize As New AppearanceObject
        Dim xtraSerializer As New DevExpress.Utils.Serializing.XmlXtraSerializer
        ' Text that is not valid Base64 makes FromBase64String throw a FormatException, which
        ' propagates out of DeserializeFromElement.
        Using ms As New System.IO.MemoryStream(Convert.FromBase64String(s))
            xtraSerializer.DeserializeObject(objectToSerialize, ms, "Appearance")
        End Using
        Return objectToSerialize
    End Function

End Class


End Namespace
