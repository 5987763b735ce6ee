' Runs a SQL command against SQL Server and returns its result sets as a DataSet, adding Double
' columns with the coordinates of any geography or geometry values. Connections live in a shared
' dictionary keyed by connection id plus connection string, so instances with the same key reuse
' one SqlConnection, which stays open between calls. Each cached connection sends server messages
' either to the debug log or to an error dialog. The native spatial libraries are loaded by
' LoadNativeAssemblies, and reading m_loadExternalLibs.Value runs that load at most once.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.SqlServer.Types
Imports System.IO
Imports System.Numerics
Imports AlreLor.Utilities
Imports AlreLor.DataSourceClasses.Utilities
Imports AlreLor.Extensions

Namespace DataSourceClasses
Public Class SqlServerDataSource
    Inherits DataSourceBase

    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function LoadLibrary(libname As String) As IntPtr
    End Function

    ''' <summary>
    ''' The factory receives a key shaped "id_connectionstring" and keeps only the text after the
    ''' first underscore. An integer id has no underscore, so for example "-100_Server=a;Database=b"
    ''' yields "Server=a;Database=b".
    ''' </summary>
    Private Shared m_DbConnections As New LockingConcurrentDictionary(Of String, SqlConnection)(
         Function(x)
             Dim connectionString As String = x.Substring(x.IndexOf("_") + 1)
             Dim m As New SqlConnection(connectionString)
             ' With this set, user errors of low severity arrive through InfoMessage instead of
             ' being thrown as SqlException. That is why the handler below has to show errors with
             ' a class above 10 to the user.
             m.FireInfoMessageEventOnUserErrors = True
             AddHandler m.InfoMessage,
             Sub(s, e)
                 For i As Integer = 0 To e.Errors.Count - 1 Step 1
                     ' Numbers in this list are logged in a short form, with only the server and
                     ' the message text.
                     Dim SuppressMessages As Integer() = New Integer() {0, 5701}
                     Dim errorMsg As String = "SQL Server message: " & e.Errors(i).Message & vbLf &
                         "Line number: " & e.Errors(i).LineNumber.ToString() & vbLf &
                         "Procedure: " & e.Errors(i).Procedure & vbLf &
                         "Error number: " & e.Errors(i).Number.ToString() & vbLf &
                         "State: " & e.Errors(i).State.ToString() & vbLf &
                         "Class: " & e.Errors(i).Class.ToString() & vbLf &
                         "Server: " & e.Errors(i).Server
                     ' A message reaches the user dialog only when its severity class is above 10 (an
                     ' error, not an informational message) and its number is not in SuppressMessages.
                     ' Every other message is logged at debug level.
                     If e.Errors(i).Number.IsIn(SuppressMessages) Then
                         CommonServiceProviders.Logger.Debug($"SQL Server message from '{e.Errors(i).Server}': {e.Errors(i).Message}")
                     ElseIf e.Errors(i).Class <= 10 Then
                         CommonServiceProviders.Logger.Debug(errorMsg)
                     Else
                         CommonServiceProviders.MessageBox.ShowError(errorMsg)
                     End If
                 Next
             End Sub
             Return m
         End Function)

    ''' <summary>
    ''' Always yields True, even when loading failed, because LoadNativeAssemblies swallows its
    ''' exceptions when no debugger is attached.
    ''' </summary>
    Public Shared m_loadExternalLibs As New Lazy(Of Boolean)(
    Function()
        LoadNativeAssemblies(AppDomain.CurrentDomain.BaseDirectory)
        Return True
    End Function)

    ''' <summary>
    ''' Becomes part of the connection cache key. Parameterless instances all use -100, so those
    ''' with equal connection strings share one connection.
    ''' </summary>
    Private m_connectionid As Integer = -100

    Public Sub New()
        DbConnectionString = ""
        CommandTimeout = 300
    End Sub

    Public Sub New(connectionid As Integer)
        DbConnectionString = ""
        CommandTimeout = 300
        m_connectionid = connectionid
    End Sub

    Public Shared Sub LoadNativeAssemblies(rootApplicationPath As String)
        Try
            ' An IntPtr wider than 4 bytes means a 64-bit process, so the x64 subfolder is used.
            ' Otherwise the x86 subfolder is used.
            Dim nativeBinariesPath = If(IntPtr.Size > 4, Path.Combine(rootApplicationPath, "x64\"), Path.Combine(rootApplicationPath, "x86\"))
            LoadNativeAssembly(nativeBinariesPath, "msvcr120.dll")
            LoadNativeAssembly(nativeBinariesPath, "SqlServerSpatial140.dll")
        Catch ex As Exception
            ' Load failures are swallowed silently unless a debugger is attached, in which case
            ' they are rethrown.
            If Debugger.IsAttached Then
                Throw
            End If
        End Try
    End Sub

    Private Shared Sub LoadNativeAssembly(nativeBinaryPath As String, assemblyName As String)
        Dim libraryPath As String = Path.Combine(nativeBinaryPath, assemblyName)
        ' LoadLibrary returns zero on failure. SetLastError on the import is what lets
        ' GetLastWin32Error report the cause.
        Dim ptr As IntPtr = LoadLibrary(libraryPath)
        If ptr = IntPtr.Zero Then
            Throw New Exception($"Error loading {assemblyName} (ErrorCode: {Marshal.GetLastWin32Error()})")
        End If
    End Sub

    <Description("Database connection string. Ex: Server=myServerAddress;Database=myDataBase;User Id=myUsername;Password=myPassword;")>
    Public Property DbConnectionString As String


    <Description("Command execution timeout in seconds")>
    <DefaultValue(300)>
    Public Property CommandTimeout As Integer

    Public Overrides Function GetData(Command As String) As Object
        Output.Length = 0

        ' The key is built on each call, so changing DbConnectionString after a call selects a
        ' different cached connection. The previous connection is left in the cache.
        Dim connection As SqlConnection = m_DbConnections.GetOrAdd($"{m_connectionid.ToString()}_{Me.DbConnectionString}")
        Dim cmd As SqlCommand = connection.CreateCommand
        cmd.CommandText = Command
        cmd.CommandTimeout = Me.CommandTimeout

        Try
            ' The connection is opened only when it is closed. It is never closed or disposed
            ' here, so later calls reuse it.
            If connection.State = ConnectionState.Closed Then connection.Open()
        Catch ex As SqlException
            Throw
        End Try

        Dim adapter As New SqlDataAdapter(cmd)
        Dim ds As New DataSet
        ' Fill adds one DataTable per result set returned by the command.
        adapter.Fill(ds)

        If ds IsNot Nothing Then
            For Each dataTable As DataTable In ds.Tables
                ' Ordinals are collected first, because adding columns while enumerating the
                ' Columns collection would modify it during the loop.
                Dim intGeographyColIndexes As New List(Of Integer)
                Dim intGeometryColIndexes As New List(Of Integer)
                For Each column As DataColumn In dataTable.Columns
                    If column.DataType Is GetType(SqlGeography) Then
                        intGeographyColIndexes.Add(column.Ordinal)
                    ElseIf column.DataType Is GetType(SqlGeometry) Then
                        intGeometryColIndexes.Add(column.Ordinal)
                    End If
                Next
                If intGeographyColIndexes.Count > 0 Then
                    'Suspend the Table events 
                    dataTable.BeginLoadData()
                    For Each intColIndex As Integer In intGeographyColIndexes
                        ' New columns are appended at the end, so the recorded ordinals stay
                        ' valid. For example, geography column "Loc" at ordinal 2 of a 3-column
                        ' table gains "Loc.Latitude" at 3 and "Loc.Longitude" at 4.
                        dataTable.Columns.Add(dataTable.Columns(intColIndex).ColumnName + ".Latitude", GetType(Double))
                        dataTable.Columns.Add(dataTable.Columns(intColIndex).ColumnName + ".Longitude", GetType(Double))

                    Next
                    For Each intColIndex As Integer In intGeographyColIndexes
                        Dim colName As String = dataTable.Columns(intColIndex).ColumnName
                        Dim NewLatColName As String = colName + ".Latitude"
                        Dim NewLongColName As String = colName + ".Longitude"
                        For Each r As DataRow In dataTable.Rows
                            Dim geography As SqlGeography = r(intColIndex)
                            ' A value whose IsNull is True, or whose Lat or Long is null, leaves
                            ' both new cells as DBNull.
                            If geography?.IsNull = False AndAlso Not geography.Lat.IsNull AndAlso Not geography.Long.IsNull Then
                                r(NewLatColName) = geography.Lat.Value
                                r(NewLongColName) = geography.Long.Value
                            End If
                        Next
                    Next
                    dataTable.EndLoadData()
                End If
                If intGeometryColIndexes.Count > 0 Then
                    ' This load mode is ended by the EndLoadData call that follows this block,
                    ' which runs for every table.
                    dataTable.BeginLoadData()
                    For Each intColIndex As Integer In intGeometryColIndexes
                        dataTable.Columns.Add(dataTable.Columns(intColIndex).ColumnName + ".STX", GetType(Double))
                        dataTable.Columns.Add(dataTable.Columns(intColIndex).ColumnName + ".STY", GetType(Double))

                    Next
                    For Each intColIndex As Integer In intGeometryColIndexes
                        Dim colName As String = dataTable.Columns(intColIndex).ColumnName
                        Dim NewXColName As String = colName + ".STX"
                        Dim NewYColName As String = colName + ".STY"
                        For Each r As DataRow In dataTable.Rows
                            Dim SqlGeometry As SqlGeometry = CType(r(intColIndex), SqlGeometry)
                            ' As with geography, the X and Y cells stay DBNull when the value is
                            ' null or STX or STY is null.
                            If SqlGeometry?.IsNull = False AndAlso Not SqlGeometry.STX.IsNull AndAlso Not SqlGeometry.STY.IsNull Then
                                r(NewXColName) = SqlGeometry.STX.Value
                                r(NewYColName) = SqlGeometry.STY.Value
                            End If
                        Next
                    Next
                End If
                dataTable.EndLoadData()

            Next
        End If

        ' The DataSet is returned as Object. It was created above, so it is never Nothing at this
        ' point.
        Return ds

    End Function

End Class

End Namespace
