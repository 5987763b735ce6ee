Imports System.Xml.Linq
Imports YAXLib

Namespace Serialization
    ''' <summary>
    ''' Stores a string member encrypted with Cryptography.Symmetric.QuickEncrypt.
    ''' </summary>
    Public Class YAXLibEncrypted
        Implements ICustomSerializer(Of String)

        ''' <summary>
        ''' Every serialize path goes through QuickEncrypt: Nothing or "" is stored as "", and other
        ''' text as Base64 with a random IV, so the same string gives different stored text on each
        ''' save.
        ''' </summary>
        Public Sub SerializeToAttribute(objectToSerialize As String, attrToFill As XAttribute) Implements ICustomSerializer(Of String).SerializeToAttribute
            attrToFill.Value = Cryptography.Symmetric.QuickEncrypt(objectToSerialize)
        End Sub

        Public Sub SerializeToElement(objectToSerialize As String, elemToFill As XElement) Implements ICustomSerializer(Of String).SerializeToElement
            elemToFill.Value = Cryptography.Symmetric.QuickEncrypt(objectToSerialize)
        End Sub

        ''' <summary>
        ''' Same encryption for the value form, used when the member is not written as its own
        ''' attribute or element.
        ''' </summary>
        Public Function SerializeToValue(objectToSerialize As String) As String Implements ICustomSerializer(Of String).SerializeToValue
            Return Cryptography.Symmetric.QuickEncrypt(objectToSerialize)
        End Function

        ''' <summary>
        ''' Every deserialize path goes through QuickDecrypt, so stored text that QuickEncrypt did
        ''' not produce (plain text, tampered or bad Base64) reads as "" instead of throwing.
        ''' </summary>
        Public Function DeserializeFromAttribute(attrib As XAttribute) As String Implements ICustomSerializer(Of String).DeserializeFromAttribute
            Return Cryptography.Symmetric.QuickDecrypt(attrib.Value)
        End Function

        Public Function DeserializeFromElement(element As XElement) As String Implements ICustomSerializer(Of String).DeserializeFromElement
            Return Cryptography.Symmetric.QuickDecrypt(element.Value)
        End Function

        Public Function DeserializeFromValue(value As String) As String Implements ICustomSerializer(Of String).DeserializeFromValue
            Return Cryptography.Symmetric.QuickDecrypt(value)
        End Function
    End Class
End Namespace
