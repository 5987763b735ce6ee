' Keeps one set of saved queries and their groups in two table wrappers, loaded either from the
' SQL repository or from an XML file and written back the same way. LoadSet fills both tables, and
' SaveQuery, AddGroup and SaveAllChanges push edits out. In database mode each save reloads the
' set, so any row position a caller holds is lost. The XML path accepts two layouts: a list of
' LPQuery elements, or a DataSet with groups in its first table and queries in its second, which
' is the layout SaveSetAs writes. When a DataSet file has integer group and query id columns,
' those rows get fresh GUIDs on load.
Imports AlreLor.LogParserLizard.LPLInputs.DataFactory
Namespace DataLayer
Public Class QueriesSet

    ''' <summary>
    ''' Both tables stay Nothing until LoadSet runs, and the save, lookup and copy members read them
    ''' without checking.
    ''' </summary>
    Private m_Queries As LplQuries = Nothing
    Private m_QueryGropus As LplQueryGroups = Nothing

    Private m_FileName As String = ""
    ''' <summary>
    ''' A set built from a file name starts in file mode: the field initializer's application
    ''' default runs first and is then overwritten here.
    ''' </summary>
    Public Sub New(filename As String)
        m_FileName = filename
        m_bLoadFromDatabase = False
    End Sub


    ''' <summary>
    ''' Chooses between the SQL repository and the XML file for LoadSet and SaveAllChanges.
    ''' </summary>
    Private m_bLoadFromDatabase As Boolean = MyAppSettings.UseSqlRepositoryByDefault

    ''' <summary>
    ''' Changing this does not reload anything; it takes effect on the next LoadSet or
    ''' SaveAllChanges.
    ''' </summary>
    Public Property LoadFromSQL As Boolean
        Get
            Return m_bLoadFromDatabase
        End Get
        Set(value As Boolean)
            m_bLoadFromDatabase = value
        End Set
    End Property
    Public ReadOnly Property FileName As String
        Get
            Return m_FileName
        End Get
    End Property
    Public ReadOnly Property Queries As LplQuries
        Get
            Return m_Queries
        End Get
    End Property

    Public ReadOnly Property Groups As LplQueryGroups
        Get
            Return m_QueryGropus
        End Get
    End Property
    ''' <summary>
    ''' Writes the given query row into the set and returns the GUID that the row keeps in the set.
    ''' A new row is added when the query has an empty GUID, when SaveAsNew is set, or when its GUID
    ''' is not in the table; otherwise the matching row is overwritten.
    ''' </summary>
    Public Function SaveQuery(query As LplQuries, Optional SaveAsNew As Boolean = False, Optional SaveToSql As Boolean = False) As System.Guid
        Dim QueriesTable = m_Queries

        If query.fld_QueryGUID.Equals(Guid.Empty) OrElse SaveAsNew OrElse Not QueriesTable.FindBy_QueryGUID(query.fld_QueryGUID) Then
            QueriesTable.AddNew()
        End If
        ' The target row's GUID is taken before the copy and put back after it, so CopyRowValues
        ' cannot replace it with the incoming query's GUID. With SaveAsNew, the new row therefore
        ' keeps its own id.
        Dim id = QueriesTable.fld_QueryGUID
        QueriesTable.CopyRowValues(query)
        QueriesTable.fld_QueryGUID = id
        ' With SaveToSql while in file mode, a further copy goes to the SQL repository under a
        ' fresh GUID, so it never shares an id with the file copy.
        If SaveToSql AndAlso Not LoadFromSQL Then
            'Save to local SQL Db (not network)
            ' -----------------------------------
            'Load query group from config
            Dim CurrentGroupTable As New LplQueryGroups
            ' The query's group must exist in the repository before the query is saved there, so a
            ' group missing from the repository is copied across from this set's group table.
            If Not CurrentGroupTable.LoadBy_QueryGroupGUID(query.fld_QueryGroupGUID) Then
                CurrentGroupTable.AddNew()
                m_QueryGropus.FindBy_QueryGroupGUID(query.fld_QueryGroupGUID)
                CurrentGroupTable.CopyRowValues(m_QueryGropus)
                CurrentGroupTable.Save()
            End If
            ' create new query instance
            '--------------------------
            Dim NewSqlRecord As New LplQuries(Me)
            NewSqlRecord.AddNew()
            NewSqlRecord.CopyRowValues(query)
            ' set GUID
            '---------
            NewSqlRecord.fld_QueryGUID = Guid.NewGuid()
            ' save query 

            NewSqlRecord.Save()
        End If

        ' In file mode this backs up and rewrites the whole file; in database mode it saves both
        ' tables and reloads them.
        SaveAllChanges()
        Return id
    End Function
    Public Sub LoadSet(fName As String)
        m_FileName = fName
        LoadSet()
    End Sub
    ''' <summary>
    ''' In database mode the existing tables are reused: each is pointed at the current connection
    ''' string, emptied and refilled. The early return means the sort orders set at the end apply
    ''' only on the file path.
    ''' </summary>
    Public Sub LoadSet()

        If m_bLoadFromDatabase Then
            Rem load queries from databse
            If m_QueryGropus Is Nothing Then
                m_QueryGropus = New LplQueryGroups
            Else
                If Not m_QueryGropus.ConnectionString = MyAppSettings.SqlDbConnectionString Then
                    m_QueryGropus.ConnectionString = MyAppSettings.SqlDbConnectionString
                End If
                m_QueryGropus.FlushData()
            End If
            m_QueryGropus.LoadAll()
            If m_Queries Is Nothing Then
                m_Queries = New LplQuries(Me)
            Else
                If Not m_Queries.ConnectionString = MyAppSettings.SqlDbConnectionString Then
                    m_Queries.ConnectionString = MyAppSettings.SqlDbConnectionString
                End If
                m_Queries.FlushData()
            End If
            m_Queries.LoadAll()
            Return
        End If

        Dim doc As New Xml.XmlDocument
        ' A missing file leaves the document empty, so the LPQuery test fails, the DataSet read
        ' below is skipped and the placeholder group and query are created.
        If IO.File.Exists(m_FileName) Then doc.Load(m_FileName)

        ' File loads always start from fresh tables, so edits not yet saved are dropped.
        m_Queries = New LplQuries(Me)
        m_QueryGropus = New LplQueryGroups
        If doc.SelectSingleNode("ArrayOfLPQuery") IsNot Nothing Then

            Dim NodeList = doc.SelectNodes("ArrayOfLPQuery/LPQuery")
            For Each Node As Xml.XmlNode In NodeList
                Dim SqlName As String = Node.SelectSingleNode("QueryName").InnerText.Trim
                Dim SqlDescription As String = Node.SelectSingleNode("QueryDescription").InnerText.Trim
                Dim SqlData As String = Node.SelectSingleNode("QueryData").InnerText.Trim
                Dim SqlID As String = Node.SelectSingleNode("QueryID").InnerText.Trim
                ' Log type and group name are upper-cased, so groups written as "Web" and "WEB"
                ' merge into one group. This also makes the type match the upper-case cases in
                ' MapLogParserStudioLogTypes.
                Dim SqlType As String = Node.SelectSingleNode("LogType").InnerText.Trim.ToUpper
                Dim sqlGroup As String = Node.SelectSingleNode("QueryCategory").InnerText.Trim.ToUpper
                Dim fav As String = Node.SelectSingleNode("IsFavorite").InnerText.Trim.ToUpper

                ' Groups are matched by name within this load. The first query that names a group
                ' creates it with a new GUID, and later queries reuse it; either way that row is
                ' left current for the group GUID copied below.
                If Not m_QueryGropus.FindBy_QueryGroupName(sqlGroup) Then
                    m_QueryGropus.AddNew()
                    m_QueryGropus.fld_QueryGroupGUID = Guid.NewGuid
                    m_QueryGropus.fld_QueryGroupName = sqlGroup
                End If

                With m_Queries
                    .AddNew()
                    .fld_QueryGUID = Guid.NewGuid
                    .fld_QueryGroupGUID = m_QueryGropus.fld_QueryGroupGUID
                    .fld_QueryName = SqlName
                    .fld_QueryType = MapLogParserStudioLogTypes(SqlType)
                    .fld_Query = SqlData
                    .fld_Description = SqlDescription
                End With
            Next

        Else

            'Load from dataset column order is different/
            Dim QueriesDataSet As New DataSet
            If IO.File.Exists(m_FileName) Then QueriesDataSet.ReadXml(m_FileName)
            ' Maps each integer QueryGroupId in the file to the GUID given to that group, so query
            ' rows can be linked again after their integer ids are dropped.
            Dim GroupsIdToGuidDictionary As New Dictionary(Of Integer, Guid)
            ' A missing file or one with no tables gives one placeholder group holding
            ' one placeholder query.
            If QueriesDataSet.Tables.Count < 1 Then
                m_QueryGropus.AddNew()
                m_QueryGropus.fld_QueryGroupName = "New Query Group"
                m_QueryGropus.AcceptChanges()
                m_QueryGropus.AcceptChanges()
                m_Queries.AddNew()
                m_Queries.fld_QueryGroupGUID = m_QueryGropus.fld_QueryGroupGUID
                m_Queries.fld_QueryType = DataFactory.InputTypes.BINI

                m_Queries.fld_Query = $"-- New query set is created because query set file '{m_FileName}' is missing{vbCrLf}SELECT TOP 100 * FROM System"
                m_Queries.fld_QueryName = "New Query"
                m_Queries.AcceptChanges()
                m_Queries.AcceptChanges()
            Else
                ' Every row of the first table becomes a group. If the file has a QueryGroupId
                ' column, each group gets a new GUID and a repeated QueryGroupId makes
                ' Dictionary.Add throw; otherwise the group GUID is left as CopyRowValues sets it.
                For Each dr As DataRow In QueriesDataSet.Tables(0).Rows
                    m_QueryGropus.AddNew()
                    m_QueryGropus.CopyRowValues(dr)
                    If dr.Table.Columns.IndexOf("QueryGroupId") >= 0 Then
                        m_QueryGropus.fld_QueryGroupGUID = Guid.NewGuid
                        GroupsIdToGuidDictionary.Add(dr("QueryGroupId"), m_QueryGropus.fld_QueryGroupGUID)
                    End If

                Next
                If QueriesDataSet.Tables.Count > 1 Then
                    For Each dr As DataRow In QueriesDataSet.Tables(1).Rows
                        m_Queries.AddNew()
                        m_Queries.CopyRowValues(dr)
                        ' Example: a group row with QueryGroupId 3 got GUID G, so every query row
                        ' with QueryGroupId 3 gets fld_QueryGroupGUID G. A query whose
                        ' QueryGroupId has no group row makes the dictionary lookup throw
                        ' KeyNotFoundException.
                        If dr.Table.Columns.IndexOf("QueryId") >= 0 Then
                            m_Queries.fld_QueryGUID = Guid.NewGuid
                            m_Queries.fld_QueryGroupGUID = GroupsIdToGuidDictionary(dr("QueryGroupId"))
                        End If

                    Next
                End If
            End If
        End If
        m_QueryGropus.Sort = "QueryGroupName"
        m_Queries.Sort = "QueryName ASC"
    End Sub

    ''' <summary>
    ''' Database mode saves both tables and then calls LoadSet, which refills them from the
    ''' repository. File mode keeps one previous version as FileName.bak, overwriting any older
    ''' backup. A failed backup is reported, but the save still goes ahead.
    ''' </summary>
    Public Sub SaveAllChanges()
        If m_bLoadFromDatabase Then
            m_QueryGropus.Save()
            m_Queries.Save()
            LoadSet()
            Return
        End If
        Dim doc As New DataSet
        If IO.File.Exists(m_FileName) Then
            Try
                IO.File.Copy(m_FileName, m_FileName + ".bak", True)
            Catch ex As Exception
                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
            End Try
        End If
        SaveSetAs(m_FileName)
    End Sub

    ''' <summary>
    ''' Returns a detached one-row copy of the query, so edits to it change nothing in the set until
    ''' it is passed back to SaveQuery. Returns Nothing when the GUID is absent.
    ''' </summary>
    Public Function GetQueryClone(QueryId As Guid) As LplQuries
        If m_Queries.FindBy_QueryGUID(QueryId) Then
            Dim q As New LplQuries(Me)
            q.AddNew()
            q.CopyRowValues(m_Queries)
            Return q
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike GetQueryClone, this returns the set's own table with the found row current. Writing
    ''' to it edits the set directly, and any later lookup on the set moves that current row.
    ''' </summary>
    Public Function GetQueryRef(QueryId As Guid) As LplQuries
        If m_Queries.FindBy_QueryGUID(QueryId) Then
            Return m_Queries
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Gives an empty string for an unknown GUID rather than Nothing.
    ''' </summary>
    Public Function GetGroupName(GroupId As Guid) As String
        If m_QueryGropus.FindBy_QueryGroupGUID(GroupId) Then
            Return m_QueryGropus.sfld_QueryGroupName.Trim
        End If
        Return ""
    End Function
    ''' <summary>
    ''' The new group's GUID is read before SaveAllChanges because in database mode the save reloads
    ''' the table, and the current row afterwards need not be the new group.
    ''' </summary>
    Public Function AddGroup(Name As String) As Guid
        m_QueryGropus.AddNew()
        m_QueryGropus.sfld_QueryGroupName = Name.Trim
        Dim GroupId = m_QueryGropus.fld_QueryGroupGUID
        SaveAllChanges()
        Return GroupId
    End Function


    ''' <summary>
    ''' Writes groups as the first table and queries as the second, the order LoadSet's DataSet
    ''' branch reads. The copies hold every row of the underlying tables, whatever sort is set, and
    ''' are written without a schema. The given name also becomes the set's file for later saves.
    ''' </summary>
    Public Sub SaveSetAs(filename As String)
        Dim QueriesDataSet As New DataSet

        Dim GroupTableCopy As DataTable = m_QueryGropus.DefaultView.Table.Copy
        QueriesDataSet.Tables.Add(GroupTableCopy)

        Dim QueriesTableCopy As DataTable = m_Queries.DefaultView.Table.Copy
        QueriesDataSet.Tables.Add(QueriesTableCopy)
        m_FileName = filename
        Dim dir As String = IO.Path.GetDirectoryName(m_FileName)
        ' A bare file name has an empty directory part, so nothing is created and the file is
        ' written relative to the current directory.
        If Not String.IsNullOrEmpty(dir) AndAlso Not IO.Directory.Exists(dir) Then IO.Directory.CreateDirectory(dir)

        QueriesDataSet.WriteXml(m_FileName)



    End Sub

    ''' <summary>
    ''' Returns the same two-table copy that SaveSetAs would write, detached from the set, so
    ''' changes to it are never saved.
    ''' </summary>
    Public Function GetDataSet() As DataSet
        Dim GroupTableCopy As DataTable = m_QueryGropus.DefaultView.Table.Copy

        Dim QueriesTableCopy As DataTable = m_Queries.DefaultView.Table.Copy

        Dim QueriesDataSet As New DataSet

        QueriesDataSet.Tables.Add(GroupTableCopy)


        QueriesDataSet.Tables.Add(QueriesTableCopy)
        Return QueriesDataSet

    End Function

    ''' <summary>
    ''' Expects a type name that is already upper-cased. The five names in the last listed case and
    ''' any name not listed all fall back to IISW3C.
    ''' </summary>
    Private Function MapLogParserStudioLogTypes(LpsType As String) As DataFactory.InputTypes

        Select Case LpsType

            Case "ADSLOG"
                'Split Active Directory Service Interfaces (ADSI) log file.
                Return DataFactory.InputTypes.ADSI
            Case "BINLOG"
                'Split binary log file.
                Return DataFactory.InputTypes.BINI
            Case "CSVLOG"
                'Split comma-separated log file.
                Return DataFactory.InputTypes.CSVI
            Case "ETWLOG"
                'Split a log file.
                Return DataFactory.InputTypes.ETWI
            Case "EVTLOG"
                'Split a Windows event log file.
                Return DataFactory.InputTypes.EVT
            Case "FSLOG"
                'Split a file system log file.
                Return DataFactory.InputTypes.FS
            Case "HTTPERRLOG"
                'Split an HTTP error log file.
                Return DataFactory.InputTypes.HTTPERRI
            Case "IISLOG"
                'Split an IIS log file in the IIS format.
                Return DataFactory.InputTypes.IISI
            Case "IISOBDCLOG"
                'Split a Microsoft Internet Information Services (IIS) log file in
                'ODBC format.
                Return DataFactory.InputTypes.IISODBCI
            Case "IISW3CLOG"
                'Split an IIS log file in the W3C format.
                Return DataFactory.InputTypes.IISW3C
            Case "NCSALOG"
                'Split an NCSA log file.
                Return DataFactory.InputTypes.NCSAI
            Case "NETMONLOG"
                'Split a Microsoft Network Monitor log file.
                Return DataFactory.InputTypes.NETMON
            Case "REGLOG"
                'Split a system registry log file.
                Return DataFactory.InputTypes.REGI
            Case "TEXTLINELOG"
                'Split a text file treating each line as a record.
                Return DataFactory.InputTypes.TEXTLINEI
            Case "TEXTWORDLOG"
                'Split a text file treating each word as a record.
                Return DataFactory.InputTypes.TEXTWORDI
            Case "TSVLOG"
                'Split a tab-separated value log file.
                Return DataFactory.InputTypes.TSVI
            Case "URLSCANLOG"
                'Split a Microsoft URLScan log file.
                Return DataFactory.InputTypes.URLSCANI
            Case "W3CLOG"
                'Split a W3C log file.
                Return DataFactory.InputTypes.W3CI
            Case "XMLLOG"
                'Split a file in XML format.
                Return DataFactory.InputTypes.XMLI
            Case "NOTSET", "EXADBLOG", "EXRPCLOG", "EXSMTPRECLOG", "EXSMTPSENDLOG"
                Return DataFactory.InputTypes.IISW3C

            Case Else
                Return DataFactory.InputTypes.IISW3C
        End Select

    End Function

End Class


End Namespace
