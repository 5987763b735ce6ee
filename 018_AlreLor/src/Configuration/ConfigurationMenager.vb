Imports System.Collections.Specialized
Imports System.IO
Imports System.Xml.Linq

Namespace Configuration
    ''' <summary>
    ''' The appSettings section of an XML configuration file of its own:
    ''' &lt;configuration&gt;&lt;appSettings&gt;&lt;add key="..." value="..."/&gt;...
    ''' </summary>
    Public Class ConfigurationMenager
        Private ReadOnly m_FilePath As String

        ''' <summary>
        ''' The in-memory copy: LoadAppSettings refills it from the file and SaveAppSettings writes
        ''' it back.
        ''' </summary>
        Public ReadOnly Property AppSettings As New NameValueCollection()

        Public Sub New(filePath As String)
            m_FilePath = filePath
        End Sub

        Public Sub LoadAppSettings()
            ' Cleared first, so keys removed from the file don't survive a reload; if
            ' XDocument.Load then throws, the collection is left empty.
            AppSettings.Clear()
            Dim doc = XDocument.Load(m_FilePath)
            Dim section = doc.Root?.Element("appSettings")
            If section Is Nothing Then Return
            For Each add In section.Elements("add")
                ' Set replaces, so for a key listed twice the last entry in the file wins.
                AppSettings.Set(CStr(add.Attribute("key")), CStr(add.Attribute("value")))
            Next
        End Sub

        Public Sub SaveAppSettings()
            Dim section As New XElement("appSettings")
            For Each key As String In AppSettings.AllKeys
                ' A Nothing value is written as an empty string.
                section.Add(New XElement("add", New XAttribute("key", key), New XAttribute("value", If(AppSettings.Get(key), ""))))
            Next
            ' The new document holds only configuration/appSettings and replaces the whole file.
            Dim doc As New XDocument(New XDeclaration("1.0", "utf-8", Nothing), New XElement("configuration", section))
            doc.Save(m_FilePath)
        End Sub
    End Class
End Namespace
