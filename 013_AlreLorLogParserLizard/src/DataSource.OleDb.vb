' Runs a command through OLE DB and returns every result set as a DataSet, adding latitude and
' longitude columns for SQL Server geography columns. Connections are cached in a shared
' dictionary keyed by connection id plus connection string, so instances with the same pair share
' one connection across calls, and it stays open unless CloseConnection is set. Server messages go
' to the Output of the instance that first created the cached connection.
Imports Microsoft.SqlServer
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports System.Data.OleDb

Public Class OleDBDataSource
    Inherits OtherDataSourceBase

    <Description("If this parameter is True, then close database connection after executing the query. Otherwise connection will be shared on each run or for entire batch.")>
    <DefaultValue(False)>
    Public Property CloseConnection As Boolean = False

    ''' <summary>
    ''' The id keeps otherwise identical connection strings apart as distinct cached connections.
    ''' </summary>
    Public Sub New(ByVal connectionid As String)
        MyBase.New()
        Me.m_connectionid = connectionid
    End Sub

    <Description("OLEDB Connection string. Ex: Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\mydatabase.mdb;Jet OLEDB:Database Password=MyDbPassword;")>
    <Editor(GetType(WinForms.PropertyGrid.PropertyHelper_OleDBConnStringBuilder), GetType(Drawing.Design.UITypeEditor))>
    <YAXLib.YAXCustomSerializer(GetType(Serialization.YAXLibEncrypted))>
    Public Property OleDbConnectionString As String = ""

    <Description("Command execution timeout in seconds")>
    <DefaultValue(60)>
    Public Property CommandTimeout As Integer = 60

    Shared m_DbConnections As New ConcurrentDictionary(Of String, OleDb.OleDbConnection)
    Private m_connectionid As String = -100

    ''' <summary>
    ''' Loads the native assemblies from the application folder at most once, on the first read of
    ''' Value, then caches True.
    ''' </summary>
    Public Shared m_loadExternalLibs As New Lazy(Of Boolean)(Function()
                                                                 AlreLor.DataSourceClasses.SqlServerDataSource.LoadNativeAssemblies(AppDomain.CurrentDomain.BaseDirectory)
                                                                 Return True
                                                             End Function)

    Public Overrides Function GetData(Command As String) As Object

        Output.Length = 0

        Dim connStr As String = OleDbConnectionString

        ' GetOrAdd creates and wires a connection only for a new key: with id 7 and string S the
        ' key is "7_S". The handler captures this instance, so later instances reusing that key
        ' write messages to the first instance's Output.
        Dim DbConnection As OleDb.OleDbConnection = m_DbConnections.GetOrAdd(m_connectionid.ToString + "_" + connStr, Function(key)
                                                                                                                          Dim d = New OleDb.OleDbConnection(connStr)
                                                                                                                          AddHandler d.InfoMessage, Sub(s As Object, e As OleDb.OleDbInfoMessageEventArgs)
                                                                                                                                                        For Each node As OleDb.OleDbError In e.Errors
                                                                                                                                                            Output.AppendLine(node.ToString)
                                                                                                                                                        Next
                                                                                                                                                    End Sub

                                                                                                                          Return d
                                                                                                                      End Function)

        Dim DbCmd As OleDb.OleDbCommand = DbConnection.CreateCommand
        DbCmd.CommandText = Command
        DbCmd.CommandTimeout = Me.CommandTimeout
        ' A cached connection may still be open from an earlier call, so it is opened only when
        ' closed.
        If DbConnection.State = ConnectionState.Closed Then DbConnection.Open()

        Dim DbAdaptr As New OleDb.OleDbDataAdapter(DbCmd)
        Dim dS As New DataSet
        DbAdaptr.Fill(dS)

        ' Left open by default so the next call with the same key reuses it.
        If Me.CloseConnection = True Then
            DbConnection.Close()
        End If

        If dS IsNot Nothing Then

            For Each dataTable As DataTable In dS.Tables

                Dim spatialCols As List(Of Integer) = New List(Of Integer)

                ' Iterate over table columns.
                For Each dataColumn As DataColumn In dataTable.Columns

                    ' Check column type.
                    If dataColumn.DataType Is GetType(Types.SqlGeography) Then
                        ' Ordinals are gathered first because adding columns while enumerating
                        ' Columns would change the collection being enumerated.
                        spatialCols.Add(dataColumn.Ordinal)
                    End If

                Next

                ' Add extra columns to hold latitude and longitude.
                If spatialCols.Count > 0 Then
                    ' New columns go at the end of the table, so the gathered ordinals stay valid:
                    ' a column Loc gains Loc.Latitude and Loc.Longitude.
                    For Each i In spatialCols
                        dataTable.Columns.Add(dataTable.Columns(i).ColumnName + ".Latitude", GetType(Double))
                        dataTable.Columns.Add(dataTable.Columns(i).ColumnName + ".Longitude", GetType(Double))
                    Next

                    ' Extract latitudes and longitudes.
                    For Each j In spatialCols
                        Dim name As String = dataTable.Columns(j).ColumnName

                        Dim lat As String = dataTable.Columns(j).ColumnName + ".Latitude"
                        Dim lon As String = dataTable.Columns(j).ColumnName + ".Longitude"

                        For Each row As DataRow In dataTable.Rows
                            Dim geo As Types.SqlGeography = TryCast(row(j), Types.SqlGeography)
                            ' A null geography, or one that is not a point, leaves both new cells as DBNull.
                            If geo?.IsNull = False AndAlso Not geo.Lat.IsNull Then
                                row(lat) = geo.Lat.Value
                                row(lon) = geo.Long.Value
                            End If
                        Next
                    Next

                End If

            Next

        End If


        Return dS

    End Function
End Class
