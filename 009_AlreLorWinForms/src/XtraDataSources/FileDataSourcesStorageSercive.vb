' Stores DevExpress SQL data connections as one file per connection in a DataSources folder under
' the user documents folder. Saving serializes a SqlDataSource to XML, passes it through
' Symmetric.QuickEncrypt and writes it with the c_fileextensionEncrypted extension. Loading
' reverses these steps. Each file is named after the connection, with invalid file name characters
' replaced by spaces. Most failures are swallowed and reported as "no connection" or "cannot
' save", and are logged or rethrown only when a debugger is attached.
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.Wizard.Model
Imports DevExpress.DataAccess.Wizard.Services
Imports AlreLor.Cryptography
Imports AlreLor.Extensions
Imports System.IO

Namespace XtraDataSources
   Public Class FileDataSourcesStorageSercive
      Implements IConnectionStorageService

      Public Const c_fileextensionEncrypted As String = ".dtasrccfgllenc"
      Private Shared m_GlobalDbConnectionStorageLocation As String = Nothing
      ''' <summary>
      ''' Re-evaluated and the folder re-created on every read. When UserDocsFolder is empty, the
      ''' last computed value is returned, which is Nothing until one succeeds. A folder creation
      ''' failure yields Nothing.
      ''' </summary>
      Public Shared ReadOnly Property GlobalDbConnectionStorageLocation() As String
         Get
            If Not String.IsNullOrEmpty(GlobalProperties.AppContext.UserDocsFolder) Then
               m_GlobalDbConnectionStorageLocation = Path.Combine(GlobalProperties.AppContext.UserDocsFolder, "DataSources")
               Try
                  Helpers.CreateFolderRecursive(m_GlobalDbConnectionStorageLocation)
               Catch ex As Exception
                  If Debugger.IsAttached Then Throw
                  m_GlobalDbConnectionStorageLocation = Nothing
               End Try
            End If
            Return m_GlobalDbConnectionStorageLocation
         End Get
      End Property

      ''' <summary>
      ''' True only when a storage folder could be resolved and created.
      ''' </summary>
      Public ReadOnly Property CanSaveConnection() As Boolean Implements IConnectionStorageService.CanSaveConnection
         Get
            Try
               If String.IsNullOrEmpty(GlobalDbConnectionStorageLocation) Then Return False
               Return True
            Catch ex As Exception
               If Debugger.IsAttached Then GlobalProperties.Logger.Debug(ex)
               Return False
            End Try
         End Get
      End Property

      ''' <summary>
      ''' The given path's extension is always swapped for the storage extension, and the connection
      ''' name is the file name without extension. A read failure returns Nothing. A file whose
      ''' content does not parse or load as a data source is deleted and also gives Nothing.
      ''' </summary>
      Public Shared Function GetConnectionFromFile(fname As String) As SqlDataConnection
         Dim connectionName As String = Path.GetFileNameWithoutExtension(fname)
         Dim connectionString As String = Nothing
         Try
            connectionString = File.ReadAllText(Path.ChangeExtension(fname, c_fileextensionEncrypted))
            connectionString = Symmetric.QuickDecrypt(connectionString)
         Catch ex As Exception
            If Debugger.IsAttached Then GlobalProperties.Logger.Debug(ex)
         End Try
         If Not String.IsNullOrEmpty(connectionString) Then
            Try
               Dim doc As XDocument = XDocument.Parse(connectionString)
               Dim dataSource As SqlDataSource = New SqlDataSource()
               dataSource.ConnectionName = connectionName
               dataSource.Name = connectionName
               ' The decrypted text is the XML written by SaveToXml, so its first node is the data
               ' source element.
               dataSource.LoadFromXml(CType(doc.FirstNode, XElement))
               Return dataSource.Connection
            Catch ex As Exception
               If Debugger.IsAttached Then GlobalProperties.Logger.Debug(ex)
               Try
                  If File.Exists(Path.ChangeExtension(fname, c_fileextensionEncrypted)) Then
                     File.Delete(Path.ChangeExtension(fname, c_fileextensionEncrypted))
                  End If
               Catch ex2 As Exception
                  If Debugger.IsAttached Then GlobalProperties.Logger.Debug(ex)
               End Try
            End Try
         End If
         Return Nothing
      End Function

      ''' <summary>
      ''' For example, "Sales:Main" maps to "Sales Main" plus the storage extension in the storage
      ''' folder.
      ''' </summary>
      Private Function GetConnection(connectionName As String) As SqlDataConnection
         Dim filepath As String = System.IO.Path.Combine(GlobalDbConnectionStorageLocation, StringExtensions.ReplaceAll(connectionName, Path.GetInvalidFileNameChars, " "))
         filepath = filepath & c_fileextensionEncrypted
         Return GetConnectionFromFile(filepath)
      End Function

      ''' <summary>
      ''' True only when the file exists and decodes to a connection. Any failure counts as absent.
      ''' </summary>
      Public Function Contains(connectionName As String) As Boolean Implements IConnectionStorageService.Contains
         Try
            If GetConnection(connectionName) IsNot Nothing Then Return True
         Catch ex As Exception
            If Debugger.IsAttached Then GlobalProperties.Logger.Debug(ex)
         End Try
         Return False
      End Function

      ''' <summary>
      ''' File names are already sanitized, so mapping them back through GetConnection finds the
      ''' same file. Each connection is marked to store its name only. An error ends the scan and
      ''' returns whatever was collected so far.
      ''' </summary>
      Public Function GetConnections() As IEnumerable(Of SqlDataConnection) Implements IConnectionStorageService.GetConnections
         Dim lst As New List(Of SqlDataConnection)
         Try
            If String.IsNullOrEmpty(GlobalDbConnectionStorageLocation) Then Return lst
            For Each filepath In Directory.GetFiles(GlobalDbConnectionStorageLocation, "*" & ".dtasrccfgllenc")
               Dim connectionName = Path.GetFileNameWithoutExtension(filepath)
               Dim connection As SqlDataConnection = GetConnection(connectionName)
               If connection IsNot Nothing Then
                  connection.Name = connectionName
                  connection.StoreConnectionNameOnly = True
                  lst.Add(connection)
               End If
            Next
            ' Sorted by name with the culture-aware String.CompareTo.
            lst.Sort(Function(a, b) a.Name.CompareTo(b.Name))
         Catch ex As Exception
            If Debugger.IsAttached Then Throw
         End Try
         Return lst
      End Function

      ''' <summary>
      ''' Writes to an explicit path under the connection's own Name. Unlike the interface overload,
      ''' exceptions propagate to the caller. A connection that is not a SqlDataConnection fails at
      ''' the cast.
      ''' </summary>
      Public Shared Sub SaveConnection(fname As String, connection As IDataConnection)
         Dim parameters = CType(connection, SqlDataConnection).CreateDataConnectionParameters()
         Dim dataSource As New SqlDataSource(connection.Name, parameters)
         Dim connectionString As String = dataSource.SaveToXml().ToString()
         connectionString = Symmetric.QuickEncrypt(connectionString)
         fname = Path.ChangeExtension(fname, c_fileextensionEncrypted)
         File.WriteAllText(fname, connectionString)
      End Sub

      ''' <summary>
      ''' Uses the given name rather than connection.Name. When no storage folder resolved,
      ''' Path.Combine fails and the failure is swallowed, so nothing is written.
      ''' </summary>
      Public Sub SaveConnection(connectionName As String, connection As IDataConnection, saveCredentials As Boolean) Implements IConnectionStorageService.SaveConnection
         Try
            Dim parameters = CType(connection, DevExpress.DataAccess.Sql.SqlDataConnection).CreateDataConnectionParameters()
            Dim dataSource As New SqlDataSource(connectionName, parameters)
            Dim connectionString As String = dataSource.SaveToXml().ToString()
            connectionString = Symmetric.QuickEncrypt(connectionString)
            Dim filename = StringExtensions.ReplaceAll(connectionName, Path.GetInvalidFileNameChars, " ")
            filename = filename & c_fileextensionEncrypted
            File.WriteAllText(Path.Combine(GlobalDbConnectionStorageLocation, filename), connectionString)
         Catch ex As Exception
            If Debugger.IsAttached Then GlobalProperties.Logger.Debug(ex)
         End Try
      End Sub


   End Class
End Namespace
