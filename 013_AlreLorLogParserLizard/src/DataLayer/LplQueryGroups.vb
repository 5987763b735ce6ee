' Keeps a cached settings object for a query group, stored in sfld_MetaData as Base64 text of a
' binary-serialized MetaDataClass. The MetaData property fills the cache lazily and tags it with
' the GUID it was read for. When the object has moved to another GUID, the cached instance is
' first serialized back into the field of the row it came from, and then the current row's data is
' read. SaveMetaData writes the cache into the field, and the flag helpers treat fld_Flags as a
' bit set.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports AlreLor.LogParserLizard.DataLayer.AbstractClasses
Imports AlreLor.WinForms.GlobalProperties


Namespace DataLayer
    Partial Public Class LplQueryGroups
        Inherits _LplQueryGroups

        Sub New()
            ConnectionString = MyAppSettings.SqlDbConnectionString
        End Sub

#Region "Meta Data"
        ''' <summary>
        ''' A seperate MetaData field object allows us to modify the serialization outside of the database.
        ''' </summary>
        <Serializable()> Public Class MetaDataClass

        End Class

        ''' <summary>
        ''' Only MetaDataClass may be rebuilt from stored data; any other type name raises
        ''' SerializationException, which the MetaData getter catches and answers with defaults.
        ''' </summary>
        Private NotInheritable Class MetaDataBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
                If typeName = GetType(MetaDataClass).FullName Then Return GetType(MetaDataClass)
                Throw New System.Runtime.Serialization.SerializationException("Unexpected type in meta data: " & typeName)
            End Function
        End Class

        ''' <summary>
        ''' Cached settings and the GUID of the row they were read for; Guid.Empty means the cache
        ''' is not tagged yet.
        ''' </summary>
        Private m_MetaData As MetaDataClass = Nothing
        Private m_MetaDataId As Guid = Guid.Empty

        Public ReadOnly Property MetaData As MetaDataClass
            Get
                Try

                    ' Suppose the cache was read for group A while the object now points at group
                    ' B. A's instance is serialized into A's field, and then the object is moved
                    ' back to B using qId.
                    If m_MetaDataId <> fld_QueryGroupGUID AndAlso m_MetaDataId <> Guid.Empty Then
                        If m_MetaData IsNot Nothing Then
                            ' save the query data to the database in case it was modified

                            Dim qId As Guid = fld_QueryGroupGUID
                            If FindBy_QueryGroupGUID(m_MetaDataId) Then
                                sfld_MetaData = Base64Serializer(m_MetaData)
                                FindBy_QueryGroupGUID(qId)
                            End If
                            m_MetaDataId = Guid.Empty ' to make sure we don't do that again
                            m_MetaData = Nothing ' also to ensure that the code below will run
                        End If
                    End If

                    ' An empty field gives a fresh default instance. In both cases the cache is
                    ' tagged with the current GUID, so later reads return it unchanged.
                    If m_MetaData Is Nothing Then
                        If sfld_MetaData <> "" Then
                            m_MetaData = CType(Base64Deserializer(sfld_MetaData), MetaDataClass)
                        Else
                            m_MetaData = New MetaDataClass
                        End If
                        m_MetaDataId = fld_QueryGroupGUID
                    End If

                Catch ex As Runtime.Serialization.SerializationException
                    ' The stored data can't be read as MetaDataClass, so the field is cleared and
                    ' defaults are tagged as the cache, which means the error shows only once; the
                    ' warning box appears only under a debugger.
                    sfld_MetaData = ""
                    m_MetaData = New MetaDataClass
                    m_MetaDataId = fld_QueryGroupGUID
                    GlobalAppProperties.Logger.Debug(ex)
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendError("Can't load advanced query properties, chart properties, conditional formatting and/or formula fields, due to a program update. You have to set them again. We are sorry for any inconveniences.")
                    GlobalAppProperties.AppForms?.AppMainForm?.Output.AppendError(ex.Message)
                    If Debugger.IsAttached Then
                        GlobalAppProperties.MessageBoxes.ShowWarning(
                            "Can't load advanced query properties, charts properties, conditional formatting and/or formula fields, due to a program update. You have to set them again. We are sorry for any inconveniences.", "")
                    End If
                End Try

                Return m_MetaData
            End Get

        End Property

#Region " Base64Serializer & Deserializer "


        ''' <summary>
        ''' Nothing becomes an empty string, which the getter reads back as a fresh default
        ''' instance.
        ''' </summary>
        Private Function Base64Serializer(obj As Object) As String
            If obj Is Nothing Then Return ""
            Dim bf As New BinaryFormatter
            Dim ms As New System.IO.MemoryStream()
            bf.Serialize(ms, obj)
            Dim str As String = Convert.ToBase64String(ms.ToArray)
            ms.Close()
            Return str
        End Function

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
        ''' Serializes the m_MetaData field, not the property. If MetaData was never read, the cache
        ''' is Nothing and the field becomes an empty string.
        ''' </summary>
        Sub SaveMetaData()

            sfld_MetaData = Base64Serializer(m_MetaData)

        End Sub

#End Region


        ' Flag handling
        Public Enum QueryGroupFlags
            ''' <summary>
            ''' The only member is zero, so SetFlag and ClearFlag with it change nothing and
            ''' CheckFlag with it returns False.
            ''' </summary>
            NoFlags = 0
        End Enum

        Public Sub SetFlag(flag As QueryGroupFlags)
            fld_Flags = fld_Flags Or flag
        End Sub

        Public Sub ClearFlag(flag As QueryGroupFlags)
            fld_Flags = fld_Flags And Not flag
        End Sub

        ''' <summary>
        ''' Any non-zero And result converts to True, so a multi-bit argument passes when any one of
        ''' its bits is set.
        ''' </summary>
        Function CheckFlag(flag As QueryGroupFlags) As Boolean
            If (fld_Flags And flag) Then
                Return True
            End If
            Return False
        End Function



    End Class


End Namespace
