' Data-layer record for one query that adds to its generated base a cached settings object
' (MetaDataClassV35) read from the text field sfld_MetaData. It also adds display strings for the
' group, input format and output format, stored run parameters, and a bit set of display flags.
' The MetaData getter owns the load path. It reads the XML form, the helper form and a legacy
' binary form, and it rewrites legacy data in the current form. A cache read for a different query
' GUID is first dumped into that query's field. DeserializeLpl4Object reads the XML form by
' reflection over the target's properties.
Imports System.Text
Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Binary
Imports AlreLor.Extensions
Imports AlreLor.LogParser
Imports AlreLor.PortableLogParser
Imports AlreLor.Utilities
Imports AlreLor.WinForms.GlobalProperties

Imports AlreLor.LogParserLizard.DataLayer.AbstractClasses
Imports EnumDescriptionAttribute = AlreLor.Utilities.EnumDescriptionAttribute

Namespace DataLayer



    Partial Public Class LplQuries
        Inherits _LplQuries

        ''' <summary>
        ''' QuerySet is what QueryGroupName asks for group names; the connection string comes from
        ''' the application settings.
        ''' </summary>
        Sub New(ByVal QuerySet As QueriesSet)
            MyBase.New()
            Me.QuerySet = Nothing
            Me.QuerySet = QuerySet
            ConnectionString = MyAppSettings.SqlDbConnectionString
        End Sub


        Public Property IsNewQuery As Boolean = False


        Public Property QuerySet As QueriesSet

#Region " Base64Deserializer "


        ''' <summary>
        ''' Reads only the legacy binary form, because the binder accepts MetaDataClass alone. The
        ''' MetaData getter calls this only after both current readers have failed. Empty or Nothing
        ''' input returns Nothing.
        ''' </summary>
        Private Function Base64Deserializer(str As String) As Object
            If str Is Nothing OrElse str = "" Then Return Nothing
            Dim bf As New BinaryFormatter
            bf.Binder = New MetaDataBinder
            Dim byts() As Byte = Convert.FromBase64String(str)
            Dim ms As New System.IO.MemoryStream(byts)
            Dim obj = bf.Deserialize(ms)
            ms.Close()
            Return obj
        End Function

#End Region

        ''' <summary>
        ''' Shape of the legacy binary data, used only to recover its two layout strings. The binder
        ''' matches on this type's full name, so renaming or moving the class stops old data from
        ''' binding.
        ''' </summary>
        <Serializable()> Private Class MetaDataClass

            Public ChartLayout As String = ""
            Public GridLayout As String = ""

        End Class

        Private NotInheritable Class MetaDataBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
                If typeName = GetType(MetaDataClass).FullName Then Return GetType(MetaDataClass)
                Throw New System.Runtime.Serialization.SerializationException("Unexpected type in meta data: " & typeName)
            End Function
        End Class

        ''' <summary>
        ''' Cache of the query's settings and the GUID of the row it was read for; Guid.Empty means
        ''' not yet tagged.
        ''' </summary>
        Private m_MetaData As MetaDataClassV35 = Nothing
        Private m_MetaDataId As Guid = Guid.Empty

        ''' <summary>
        ''' A seperate MetaData field object allows us to modify the serialization outside of the database.
        ''' </summary>

        Public ReadOnly Property MetaData As MetaDataClassV35
            Get

                Try
                    ' Suppose the cache was read for query A while the object now holds query B.
                    ' A's cache is dumped into A's field, and the object is put back on B using
                    ' qId. The cache is then dropped so that B's data is read below.
                    If m_MetaDataId <> fld_QueryGUID AndAlso m_MetaDataId <> Guid.Empty Then
                        If m_MetaData IsNot Nothing Then
                            ' save the query data to the database in case it was modified

                            Dim qId As Guid = fld_QueryGUID
                            If FindBy_QueryGUID(m_MetaDataId) Then
                                sfld_MetaData = LplHelpers.DumpObject(m_MetaData)
                                FindBy_QueryGUID(qId)
                            End If
                            m_MetaDataId = Guid.Empty ' to make sure we don't do that again
                            m_MetaData = Nothing ' also to ensure that the code below will run
                        End If
                    End If

                    If m_MetaData Is Nothing Then
                        If sfld_MetaData <> "" Then
                            Try

                                ' The instance is created before parsing so the readers fill an
                                ' object that starts with defaults. Text starting with "<Object
                                ' ObjectType" goes through DeserializeLpl4Object, and anything
                                ' else goes through LplHelpers.SetObject.
                                m_MetaData = New MetaDataClassV35
                                If sfld_MetaData.StartsWith("<Object ObjectType") Then
                                    DeserializeLpl4Object(CObj(m_MetaData), sfld_MetaData)
                                Else
                                    LplHelpers.SetObject(CObj(m_MetaData), sfld_MetaData)
                                End If


                            Catch ex As Exception
                                ' Both current readers failed, so the text is tried as legacy
                                ' binary data. On success only GridLayout and ChartLayout carry
                                ' over, and the field is rewritten as a dump so the next load
                                ' takes the first path.
                                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                                Try
                                    ' If this also fails, defaults replace the partly filled
                                    ' instance created above.
                                    Dim oldvers = CType(Base64Deserializer(sfld_MetaData), MetaDataClass)
                                    m_MetaData = New MetaDataClassV35
                                    m_MetaData.GridLayout = oldvers.GridLayout
                                    m_MetaData.ChartLayout = oldvers.ChartLayout
                                    sfld_MetaData = LplHelpers.DumpObject(m_MetaData)

                                Catch ex2 As Exception
                                    GlobalAppProperties.ExceptionHandler.HandleDebugException(ex2)
                                    m_MetaData = New MetaDataClassV35
                                End Try
                            End Try
                        Else
                            m_MetaData = New MetaDataClassV35
                        End If
                        ' Tagging the cache with the current GUID makes later reads return it
                        ' until the object moves to another query.
                        m_MetaDataId = fld_QueryGUID
                    End If

                Catch ex As Runtime.Serialization.SerializationException
                    ' A SerializationException reaching here clears the stored text and falls back
                    ' to defaults. The user is told in the output window, and the warning box
                    ' appears only under a debugger.
                    sfld_MetaData = ""
                    m_MetaData = New MetaDataClassV35
                    GlobalAppProperties.Logger.Debug(ex)
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendError("Can't load advanced query properties, chart properties, conditional formatting and/or formula fields, due to a program update. You have to set them again. We are sorry for any inconveniences.")
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendError(ex.Message)
                    If Debugger.IsAttached Then
                        AlreLor.WinForms.GlobalProperties.MessageBoxes.ShowWarning(
                            "Can't load advanced query properties, charts properties, conditional formatting and/or formula fields, due to a program update. You have to set them again. We are sorry for any inconveniences.", "")
                    End If
                End Try

                Return m_MetaData
            End Get

        End Property

        Public ReadOnly Property QueryGroupName As String
            Get
                ' Returns an empty string when the query has no group GUID text or no QuerySet to
                ' resolve it.
                If sfld_QueryGroupGUID <> "" Then
                    If Me.QuerySet IsNot Nothing Then
                        Return Me.QuerySet.GetGroupName(fld_QueryGroupGUID)
                    End If
                End If

                Return ""
            End Get
        End Property


        Public ReadOnly Property QueryInputFormat As String
            Get
                Dim str As String
                Try
                    ' The stored number is cast to InputTypes and shown by its description. If
                    ' that throws, the number itself is shown; for example, 7 gives "Deprecated
                    ' Input Format Type No. 7".
                    str = EnumDescriptionAttribute.GetEnumDescription(CType(fld_QueryType, DataFactory.InputTypes))
                Catch ex As Exception
                    If Debugger.IsAttached Then

                    End If
                    str = "Deprecated Input Format Type No. " & fld_QueryType
                End Try
                Return str
            End Get
        End Property

        Public ReadOnly Property QueryOutputFormat As String
            Get
                Dim str As String
                Try
                    str = EnumDescriptionAttribute.GetEnumDescription(CType(fld_OutputFormat, DataFactory.OutputTypes))
                Catch ex As Exception
                    ' Unlike QueryInputFormat, this property rethrows the failure under a debugger
                    ' instead of returning the fallback text.
                    If Debugger.IsAttached Then
                        Throw
                    End If
                    str = "Deprecated Output Format Type No. " & fld_OutputFormat
                End Try
                Return str
            End Get
        End Property

        Public ReadOnly Property RunParameters As RunQueryParameters
            Get
                ' Returns Nothing when no run parameters are stored. Otherwise a new
                ' RunQueryParameters is built from the stored text on every read, so this property
                ' never writes changes to the returned object back. A parse failure is logged and
                ' the partly filled object is returned.
                If MetaData.RunParameters = "" Then Return Nothing
                Dim m_RunParameters As New RunQueryParameters
                Try
                    LplHelpers.SetObject(m_RunParameters, MetaData.RunParameters)
                Catch ex As Exception
                    AlreLor.WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                End Try
                Return m_RunParameters
            End Get
        End Property

        ''' <summary>
        ''' Only the text field is updated here; the dump is what the MetaData getter parses on the
        ''' next load.
        ''' </summary>
        Public Sub SaveMetaData()

            ' Reading MetaData makes the cache belong to the current row before it is dumped.
            sfld_MetaData = LplHelpers.DumpObject(MetaData)

        End Sub


#Region " Flag handling "

        ''' <summary>
        ''' Each value is a single bit, so flags combine with Or. For example, DisplayGrid Or
        ''' HideEditor stores 257, and CheckFlag(HideEditor) sees 257 And 256 = 256 and returns
        ''' True. The values 4 and 16 are not used.
        ''' </summary>
        Public Enum QueryFlags
            DisplayGrid = 1
            DisplayChart = 2             ' choose one of these two
            CompressNullValues = 8

            DisplayPivotGrid = 32
            DisplayPivotChart = 64
            DisplayDashboard = 128
            HideEditor = 256
        End Enum

        Public Sub SetFlag(flag As QueryFlags)
            fld_Flags = fld_Flags Or flag
        End Sub

        ''' <summary>
        ''' And Not clears only the bits of the argument and keeps the rest; for example, 257 with
        ''' HideEditor cleared becomes 1.
        ''' </summary>
        Public Sub ClearFlag(flag As QueryFlags)
            fld_Flags = fld_Flags And Not flag
        End Sub

        ''' <summary>
        ''' Any non-zero And result converts to True, so a combined argument passes if any one of
        ''' its bits is set.
        ''' </summary>
        Function CheckFlag(flag As QueryFlags) As Boolean
            If (fld_Flags And flag) Then
                Return True
            End If
            Return False
        End Function

#End Region


#Region " Meta Data "
        ''' <summary>
        ''' Settings object whose defaults are filled at construction. The creation and modification
        ''' times are the current time, both user fields take Environment.UserName, and LastRun is
        ''' the fixed date from its initializer.
        ''' </summary>
        Public Class AdvancedQueryProperties

            Public Sub New()
            End Sub

            Private m_DateCreated As DateTime = DateTime.Now
            ''' <summary>
            ''' ComponentModel.ReadOnly only stops editing in property grids; code can still set the
            ''' value.
            ''' </summary>
            <ComponentModel.ReadOnly(True)>
            Public Property TimeCreated As DateTime
                Get
                    Return m_DateCreated
                End Get
                Set(value As DateTime)
                    m_DateCreated = value
                End Set
            End Property

            Private m_CreatedBy As String = Environment.UserName
            Public Property CreatedBy As String
                Get
                    Return m_CreatedBy
                End Get
                Set(value As String)
                    m_CreatedBy = value
                End Set
            End Property

            Private m_LastModificationBy As String = Environment.UserName
            Public Property LastModificationBy As String
                Get
                    Return m_LastModificationBy
                End Get
                Set(value As String)
                    m_LastModificationBy = value
                End Set
            End Property

            Private m_LastModificationTime As DateTime = DateTime.Now
            Public Property LastModificationTime As DateTime
                Get
                    Return m_LastModificationTime
                End Get
                Set(value As DateTime)
                    m_LastModificationTime = value
                End Set
            End Property

            Private m_DateLastRun As DateTime = New DateTime(2001, 1, 1)
            <ComponentModel.ReadOnly(True)>
            Public Property LastRun As DateTime
                Get
                    Return m_DateLastRun
                End Get
                Set(value As DateTime)
                    m_DateLastRun = value
                End Set
            End Property

            ''' <summary>
            ''' Lists each public property without index parameters on its own line. Each line holds
            ''' the name passed through StringExtensions.GetCapitalizedFieldName, a colon and the
            ''' value; a Nothing value leaves the text after the colon empty.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim sb As New StringBuilder

                Dim first As Boolean = True
                For Each pi As Reflection.PropertyInfo In Me.GetType().GetProperties()
                    If pi.GetGetMethod.GetParameters.Length = 0 Then
                        If Not first Then sb.Append(vbCrLf)
                        sb.Append(StringExtensions.GetCapitalizedFieldName(pi.Name) & ": ")
                        Dim obj As Object = pi.GetValue(Me, Nothing)
                        If obj Is Nothing Then
                            sb.Append("")
                        Else
                            sb.Append(obj.ToString)
                        End If
                    End If
                    first = False
                Next

                Return sb.ToString

            End Function

        End Class

        ''' <summary>
        ''' Fills obj from the XML form: a root Object element whose ObjectType attribute is the
        ''' type's short name, plus one child element per property holding the value text and a Type
        ''' attribute. Empty text leaves obj unchanged. Malformed XML or a missing root element
        ''' throws before the loop, and the MetaData getter's catch then tries the legacy format.
        ''' </summary>
        Private Sub DeserializeLpl4Object(ByRef obj As Object, obdump As String)
            If obdump = "" Then Return

            Dim doc As New XmlDocument
            doc.LoadXml(obdump)
            Dim ob As XmlElement = doc.SelectSingleNode("Object")
            ' Data written for a different type is ignored: obj is reset to a new default instance
            ' of its own type and nothing is read.
            If ob.GetAttribute("ObjectType") <> obj.GetType.Name Then
                obj = Activator.CreateInstance(obj.GetType)
                Return
            End If

            For Each pi As Reflection.PropertyInfo In obj.GetType.GetProperties
                ' Each property has its own try, so one bad value is logged and the remaining
                ' properties are still read.
                Try

                    If pi.GetGetMethod.GetParameters.Length = 0 Then
                        ' A property with no matching element keeps its current value; the text
                        ' "(null)" sets it to Nothing.
                        Dim prop As XmlElement = ob.SelectSingleNode(pi.Name)
                        If prop IsNot Nothing Then
                            If prop.InnerText = "(null)" Then
                                pi.SetValue(obj, Nothing, Nothing)
                                Continue For
                            End If

                            Dim typeName As String = prop.GetAttribute("Type")

                            ' The Type attribute holds the CLR short name, so an Integer property
                            ' must be tagged Int32 and a Date property DateTime. The text is
                            ' converted with Visual Basic's implicit string conversion and is set
                            ' only when it differs.
                            If typeName = GetType(Integer).Name Then
                                Dim propvalue As Integer = prop.InnerText
                                If pi.GetValue(obj, Nothing) <> propvalue Then
                                    pi.SetValue(obj, propvalue, Nothing)
                                End If
                            Else
                                If typeName = GetType(Double).Name Then
                                    Dim propvalue As Double = prop.InnerText
                                    If pi.GetValue(obj, Nothing) <> propvalue Then
                                        pi.SetValue(obj, propvalue, Nothing)
                                    End If
                                Else
                                    If typeName = GetType(Decimal).Name Then
                                        Dim propvalue As Decimal = prop.InnerText
                                        If pi.GetValue(obj, Nothing) <> propvalue Then
                                            pi.SetValue(obj, propvalue, Nothing)
                                        End If
                                    Else
                                        If typeName = GetType(Date).Name Then
                                            Dim propvalue As Date = prop.InnerText
                                            If pi.GetValue(obj, Nothing) <> propvalue Then
                                                pi.SetValue(obj, propvalue, Nothing)
                                            End If
                                        Else
                                            If typeName = GetType(Boolean).Name Then
                                                Dim propvalue As Boolean = prop.InnerText
                                                If pi.GetValue(obj, Nothing) <> propvalue Then
                                                    pi.SetValue(obj, propvalue, Nothing)
                                                End If
                                            Else
                                                If typeName = GetType(String).Name Then
                                                    Dim propvalue As String = prop.InnerText
                                                    If pi.GetValue(obj, Nothing) <> propvalue Then
                                                        pi.SetValue(obj, propvalue, Nothing)
                                                    End If
                                                Else
                                                    If typeName = GetType(Guid).Name Then
                                                        ' Guid text goes through the Guid constructor, so
                                                        ' text that is not a Guid throws and the property is
                                                        ' skipped.
                                                        Dim propvalue As New Guid(prop.InnerText)
                                                        If CType(pi.GetValue(obj, Nothing), Guid) <> propvalue Then
                                                            pi.SetValue(obj, propvalue, Nothing)
                                                        End If
                                                    Else
                                                        ' Other types are compared by ToString, so a
                                                        ' property whose current value is Nothing throws
                                                        ' here and is skipped. Enums must be stored as their
                                                        ' numeric value, because Integer.Parse reads them.
                                                        If pi.GetValue(obj, Nothing).ToString <> prop.InnerText Then
                                                            If pi.PropertyType.IsEnum Then
                                                                pi.SetValue(obj, Integer.Parse(prop.InnerText), Nothing)
                                                            Else
                                                                ' FullTypeName is looked up case-insensitively in
                                                                ' every loaded assembly. Each assembly that has the
                                                                ' type produces a new instance, filled by
                                                                ' LplHelpers.SetObject and assigned, so the last
                                                                ' match wins. A failure in one assembly is logged
                                                                ' without stopping the search.
                                                                Dim fullTypeName As String = prop.GetAttribute("FullTypeName")
                                                                For Each asmb As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies
                                                                    Try
                                                                        Dim t As Type = asmb.GetType(fullTypeName, False, True)
                                                                        If t IsNot Nothing Then
                                                                            Dim newobj = Activator.CreateInstance(t)
                                                                            LplHelpers.SetObject(newobj, prop.InnerText)
                                                                            pi.SetValue(obj, newobj, Nothing)
                                                                        End If
                                                                    Catch ex As Exception
                                                                        AlreLor.WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                                                                    End Try
                                                                Next
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception
                    AlreLor.WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                End Try
            Next

        End Sub

#End Region

    End Class

End Namespace
