' Wraps the DevExpress SQL data-source wizards so a form can build, query and re-edit
' SqlDataSource objects, and supplies an in-memory connection store. CreateSqlDataSource runs the
' connection wizard first and passes its result to the query wizard, stopping at the first step
' that returns Nothing. Connection dialogs read stored connections through the shared
' DefaultConnectionStorageService. EditSavedConnection loads one connection from a file, re-runs
' the connection wizard on it and writes it back to the same file. The WorkingIndicator animation
' is stopped before any wizard dialog opens.
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.UI.Sql
Imports DevExpress.DataAccess.Wizard
Imports DevExpress.DataAccess.Wizard.Model
Imports DevExpress.DataAccess.Wizard.Services

Namespace XtraDataSources
Public Class XtraDataSourcesHelpers
    ''' <summary>
    ''' Created once when the class is first used, and every ConfigureConnectionContext built here
    ''' receives this same instance.
    ''' </summary>
    Private Shared m_DefaultProvider As IConnectionStorageService = New FileDataSourcesStorageSercive()

    ''' <summary>
    ''' The getter always returns m_DefaultProvider.
    ''' </summary>
    Public Shared Property DefaultConnectionStorageService() As IConnectionStorageService
        Get
            Return m_DefaultProvider
        End Get
        Set(ByVal value As IConnectionStorageService)
        End Set
    End Property

    Public Shared Function CreateSqLConnection(owner As Form) As SqlDataSource
        WorkingIndicator.Current.StopAnimation()
        ' Create a new SqlDataSource object.
        Dim ds = New SqlDataSource()
        ' Create a new ConfigureConnectionContext object that specifies connection settings.
        Dim context = New DevExpress.DataAccess.UI.Sql.ConfigureConnectionContext()
        context.ConnectionStorageService = DefaultConnectionStorageService
        context.Owner = owner
        ' Or-ing onto context.Options keeps the options the context already has and adds custom
        ' SQL plus the extra flag.
        context.Options = context.Options Or SqlWizardOptions.EnableCustomSql Or CType(64, SqlWizardOptions)
        ' Prompt leaves it to the wizard to ask the user whether database credentials are saved.
        context.DatabaseCredentialsSavingBehavior = DevExpress.DataAccess.Wizard.SensitiveInfoSavingBehavior.Prompt
        ' When the wizard returns False, the new data source is dropped and the caller gets
        ' Nothing.
        If (Not SqlDataSourceUIHelper.ConfigureConnection(ds, context)) Then Return Nothing
        Return ds
    End Function

    Public Shared Function CreateSqlQuery(sqlDataSource As SqlDataSource, owner As Form) As SqlDataSource
        ' A Nothing from a failed connection step passes straight through without opening the
        ' query wizard.
        If sqlDataSource Is Nothing Then Return Nothing
        WorkingIndicator.Current.StopAnimation()
        Dim context As New EditQueryContext() With {.Owner = owner}
        context.Options = context.Options Or SqlWizardOptions.QueryBuilderLight
        ' On success, the same instance that was passed in is returned, now holding the added
        ' query.
        If Not SqlDataSourceUIHelper.AddQuery(sqlDataSource, context) Then Return Nothing
        Return sqlDataSource
    End Function

    Public Shared Function CreateSqlDataSource(owner As Form) As SqlDataSource
        Dim dataSources As SqlDataSource = CreateSqLConnection(owner)
        ' For example, cancelling the connection wizard yields Nothing here, and the query wizard
        ' is never shown.
        If (dataSources IsNot Nothing) Then Return CreateSqlQuery(dataSources, owner)
        Return Nothing
    End Function

    Public Shared Sub EditSavedConnection(connectionFile As String, owner As Form)
        WorkingIndicator.Current.StopAnimation()
        Dim c = FileDataSourcesStorageSercive.GetConnectionFromFile(connectionFile)
        ' A file that yields no connection still opens the wizard, starting from an empty data
        ' source.
        Dim ds = If(c Is Nothing, New DevExpress.DataAccess.Sql.SqlDataSource(), New DevExpress.DataAccess.Sql.SqlDataSource(c.Name, c.ConnectionParameters))
        Dim context = New DevExpress.DataAccess.UI.Sql.ConfigureConnectionContext()
        context.ConnectionStorageService = DefaultConnectionStorageService
        context.Owner = owner
        context.Options = context.Options Or SqlWizardOptions.EnableCustomSql Or CType(64, SqlWizardOptions)
        context.DatabaseCredentialsSavingBehavior = DevExpress.DataAccess.Wizard.SensitiveInfoSavingBehavior.Prompt

        If (Not SqlDataSourceUIHelper.ConfigureConnection(ds, context)) Then Return

        ' Reached only when the wizard returned True, so the file is rewritten only with a
        ' completed configuration.
        FileDataSourcesStorageSercive.SaveConnection(connectionFile, CType(ds.Connection, IDataConnection))
    End Sub

End Class

''' <summary>
''' Keeps connections in a list owned by this instance for as long as the object lives, and nothing
''' is written to disk.
''' </summary>
Public Class SimpleMemoryDbConnectionStorageService
    Implements IConnectionStorageService

    Public ReadOnly Property CanSaveConnection() As Boolean Implements IConnectionStorageService.CanSaveConnection
        Get
            Return True
        End Get
    End Property

    Private m_GlobalDbConnections As New List(Of DevExpress.DataAccess.Sql.SqlDataConnection)()

    Public Function Contains(ByVal connectionName As String) As Boolean Implements IConnectionStorageService.Contains
        ' Matches by name only and returns True if any stored connection has that name.
        Return m_GlobalDbConnections.Any(Function(connection) connection.Name = connectionName)
    End Function

    Public Function GetConnections() As IEnumerable(Of DevExpress.DataAccess.Sql.SqlDataConnection) Implements IConnectionStorageService.GetConnections
        ' Returns the list itself rather than a copy, so connections saved later also appear in
        ' it.
        Return m_GlobalDbConnections
    End Function

    ''' <summary>
    ''' Appends without checking Contains, so saving the same name twice stores two entries. The
    ''' CType cast throws InvalidCastException for a connection that is not a SqlDataConnection.
    ''' </summary>
    Public Sub SaveConnection(ByVal connectionName As String, ByVal connection As IDataConnection, ByVal saveCredentials As Boolean) Implements IConnectionStorageService.SaveConnection
        ' The storage will store a connection name only in a data source and will request the corresponding connection by name from this storage.
        connection.StoreConnectionNameOnly = True
        m_GlobalDbConnections.Add(CType(connection, SqlDataConnection))
    End Sub
End Class
End Namespace
