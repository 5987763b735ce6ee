' Runs T-SQL against SQL Server and returns the results as a DataSet. Connections are cached
' process-wide under the connection id plus the resolved connection string, and they stay open
' between calls unless CloseConnection is set. User errors of low severity arrive as info messages
' rather than exceptions. They are routed to the logger or an error dialog by severity, number and
' text. After filling, each geography column gains two Double columns holding its point's latitude
' and longitude.
#Region " Imports "

Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports AlreLor.Extensions
Imports AlreLor.WinForms
Imports AlreLor.WinForms.PropertyGrid
Imports AlreLor.Serialization
Imports YAXLib

#End Region

Public Class SqlServerDataSource

    Inherits OtherDataSourceBase

#Region " Properties "

    <Description("Database connection string. Ex: Server=myServerAddress;Database=myDataBase;User Id=myUsername;Password=myPassword;")>
    <Editor(GetType(PropertyHelper_SqlConnStringBuilder), GetType(System.Drawing.Design.UITypeEditor))>
    <YAXCustomSerializerAttribute(GetType(YAXLibEncrypted))>
    Public Property DbConnectionString As String = ""

    <Description("If this parameter is True, then close database connection after executing the query. Otherwise connection will be shared on each run or for entire batch.")>
    <DefaultValue(False)>
    Public Property CloseConnection As Boolean = False

    <Description("Command execution timeout in seconds")>
    <DefaultValue(60)>
    Public Property CommandTimeout As Integer = 60

#End Region

#Region " Members "

    ''' <summary>
    ''' Messages with these error numbers are logged at debug level whatever their severity.
    ''' </summary>
    Private m_IgnoredSqlErrorNumbers As Integer() = {0, 5701}

    Private m_connectionid As String = -100

#End Region

#Region " Methods "

    Public Sub New(ByVal connectionid As String)

        m_connectionid = connectionid

    End Sub

    ''' <summary>
    ''' Shared across all instances, so a connection outlives the source that created it and is
    ''' reused by any later call with the same key.
    ''' </summary>
    Private Shared m_DbConnections As New ConcurrentDictionary(Of String, SqlConnection)

    ''' <summary>
    ''' Lazy runs the native assembly loading at most once, on the first read of Value, from the
    ''' application's base directory. The default Lazy mode also makes concurrent first reads wait
    ''' for that single run.
    ''' </summary>
    Public Shared m_loadExternalLibs As New Lazy(Of Boolean)(Function()

                                                                 Global.AlreLor.DataSourceClasses.SqlServerDataSource.LoadNativeAssemblies(AppDomain.CurrentDomain.BaseDirectory)

                                                                 Return True

                                                             End Function)

    Public Overrides Function GetData(ByVal Command As String) As Object

        Output.Length = 0

        ' The stored string passes through the helper before use, and the helper's result, not the
        ' stored text, forms the cache key.
        Dim connstr As String = HelpersUI.GetSqlConnectionString(DbConnectionString)

        Dim DbConnection As SqlConnection =
            m_DbConnections.GetOrAdd(
            m_connectionid.ToString() + "_" + connstr, Function(s)

                                                           Dim _cnn As New SqlConnection(connstr)

                                                           ' With this set, errors of severity 16 or lower
                                                           ' raise InfoMessage instead of throwing from the
                                                           ' command. A batch can then continue past them, and
                                                           ' the handler below decides how each one is
                                                           ' reported.
                                                           _cnn.FireInfoMessageEventOnUserErrors = True

                                                           AddHandler _cnn.InfoMessage, Sub(obj As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)

                                                                                            For i As Integer = 0 To e.Errors.Count - 1
                                                                                                ' The full text with line, procedure, number, state,
                                                                                                ' class and server is used for warnings, dialogs and
                                                                                                ' the higher debug branch. The short debug form
                                                                                                ' carries only the server and the message.
                                                                                                Dim m As String = "SQL Server message: " & e.Errors(i).Message & vbLf & _
                                                                                     "Line number: " & e.Errors(i).LineNumber.ToString() & _
                                                                                     vbLf & "Procedure: " & e.Errors(i).Procedure & vbLf & _
                                                                                     "Error number: " & e.Errors(i).Number.ToString() & vbLf & _
                                                                                     "State: " & e.Errors(i).State.ToString() & vbLf & _
                                                                                     "Class: " & e.Errors(i).Class.ToString() & vbLf & _
                                                                                     "Server: " & e.Errors(i).Server

                                                                                                ' Informational messages (severity 10 or lower) or
                                                                                                ' messages listed as ignored are logged in short
                                                                                                ' form at debug level. Of the
                                                                                                ' rest, messages containing "warning:" in any case
                                                                                                ' are logged as warnings, and all others open an
                                                                                                ' error dialog.
                                                                                                If e.Errors(i).Class <= 10 OrElse e.Errors(i).Number.IsIn(m_IgnoredSqlErrorNumbers) Then
                                                                                                    CommonServiceProviders.Logger.Debug(String.Format("SQL Server message from '{0}': ", e.Errors(i).Server) + e.Errors(i).Message)
                                                                                                Else
                                                                                                    If e.Errors(i).Message.ToLower().Contains("warning:") Then
                                                                                                        CommonServiceProviders.Logger.Warning(m)
                                                                                                    Else
                                                                                                        ' This test uses the error number, not the class.
                                                                                                        ' Example: a class 16 message numbered 50000 without
                                                                                                        ' "warning:" opens a dialog, while one numbered 8 is
                                                                                                        ' logged at debug level.
                                                                                                        If e.Errors(i).Number < 17 Then
                                                                                                            CommonServiceProviders.Logger.Debug(m)
                                                                                                        Else
                                                                                                            CommonServiceProviders.MessageBox.ShowError(m)
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next

                                                                                        End Sub

                                                           Return _cnn

                                                       End Function)

        ' The command is built before the connection is opened, since it needs only the connection
        ' object, not an open state.
        Dim DbCommand As SqlCommand = DbConnection.CreateCommand()

        DbCommand.CommandText = Command
        DbCommand.CommandTimeout = CommandTimeout

        Dim DbDataAdapter As SqlDataAdapter
        Dim DtResult As DataSet

        Try

            ' Error number 18456 drops the cached password for the stored connection string, so a
            ' later call does not reuse it, and the same exception is then rethrown unchanged.
            If DbConnection.State = ConnectionState.Closed Then DbConnection.Open()

        Catch sqlexp As SqlException When sqlexp.Number = 18456

            HelpersUI.RemoveFromSqlConnectionStringPasswordCache(DbConnectionString)

            Throw

        End Try

        DbDataAdapter = New SqlDataAdapter(DbCommand)

        DtResult = New DataSet()

        ' The connection is open by now, so Fill leaves it open afterwards and adds one table per
        ' result set.
        DbDataAdapter.Fill(DtResult)

        If CloseConnection Then DbConnection.Close()

        If DtResult IsNot Nothing Then

            ' Geography ordinals are collected first and the columns added afterwards, because
            ' adding to Columns while enumerating it would fail the enumeration.
            For Each dt As DataTable In DtResult.Tables

                Dim GeographyColumns As New List(Of Integer)

                For Each dc As DataColumn In dt.Columns

                    If dc.DataType Is GetType(Microsoft.SqlServer.Types.SqlGeography) Then

                        GeographyColumns.Add(dc.Ordinal)

                    End If

                Next

                If GeographyColumns.Count > 0 Then

                    For Each columnIndex In GeographyColumns

                        ' New columns are appended at the end, so the collected ordinals still
                        ' point at the original geography columns. Example: "Loc" at ordinal 2
                        ' gains "Loc.Latitude" and "Loc.Longitude" as the last two columns.
                        dt.Columns.Add(dt.Columns(columnIndex).ColumnName + ".Latitude", GetType(Double))
                        dt.Columns.Add(dt.Columns(columnIndex).ColumnName + ".Longitude", GetType(Double))

                    Next

                    For Each columnIndex In GeographyColumns

                        Dim geoColumnName As String = dt.Columns(columnIndex).ColumnName
                        Dim gLat As String = dt.Columns(columnIndex).ColumnName + ".Latitude"
                        Dim gLongit As String = dt.Columns(columnIndex).ColumnName + ".Longitude"

                        ' Each row is read by ordinal and written by name, and a point value fills
                        ' both cells from its Lat and Long.
                        For Each dr As DataRow In dt.Rows

                            Dim gv As Microsoft.SqlServer.Types.SqlGeography = TryCast(dr(columnIndex), Microsoft.SqlServer.Types.SqlGeography)

                            ' A Nothing or SQL NULL geography, or one that is not a point, leaves both new cells as DBNull.
                            If gv?.IsNull = False AndAlso Not gv.Lat.IsNull Then

                                dr(gLat) = gv.Lat.Value
                                dr(gLongit) = gv.Long.Value

                            End If

                        Next

                    Next

                End If

            Next

        End If

        ' Tables without geography columns come back unchanged.
        Return DtResult

    End Function

#End Region

End Class
