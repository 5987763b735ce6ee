' Runs SQL against a SQLite database and returns the results as a DataSet. Connections live in a
' process-wide dictionary keyed by connection id plus the effective connection string, so calls
' with the same key reuse one connection. That connection stays open unless CloseConnection is
' set. A shared handler on the library's connection-changed event runs the hook that each
' constructor installs, which registers a parsing module, native extensions and helper functions
' on every connection as it opens. Statements traced on a connection are appended to Output, which
' each call clears first.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.SQLite
Imports AlreLor.Extensions
Imports AlreLor.Serialization
Imports AlreLor.UniversalLogParser.Common
Imports AlreLor.WinForms
Imports AlreLor.WinForms.PropertyGrid
Imports YAXLib

Public Class SQLiteDataSource
    Inherits OtherDataSourceBase

#Region " Properties "

    <Description("The path of the SQLite data source file. Don't set if present in connection string ")>
    <Category("Basic Settings")>
    <Editor(GetType(PropertyHelper_SelectFile), GetType(System.Drawing.Design.UITypeEditor))>
    <DefaultValue("")>
    Public Property DatabaseFile As String = ""

    <Description("Password for protected data source file. Don't set if present in connection string ")>
    <Category("Basic Settings")>
    <PasswordPropertyText(True)>
    <DefaultValue("")>
    <YAXCustomSerializerAttribute(GetType(YAXLibEncrypted))>
    Public Property Password As String = ""

    <Description("SQLite Connection string. Ex: Data Source=c:\mydb.db;Version=3;Password=myPassword;")>
    <Category("Connection Settings Advanced")>
    <DefaultValue("Data Source=:memory:")>
    <YAXCustomSerializerAttribute(GetType(YAXLibEncrypted))>
    Public Property ConnectionString As String = "Data Source=:memory:"

    <Category("Connection Settings Advanced")>
    <Description("Command execution timeout in seconds")>
    <DefaultValue(60)>
    Public Property CommandTimeout As Integer = 60

    <Description("If this parameter is True, then close database connection after executing the query. Otherwise connection will be shared on each run or for entire batch.")>
    <DefaultValue(False)>
    Public Property CloseConnection As Boolean = False

#End Region

#Region " Members "

    Private m_connectionid As String = -100

    ' The hook runs on every successful open of any SQLite connection (the library's Opened event).
    Private Shared AfterSucesfullConnectionOpen As Action(Of SQLiteConnection)
    ''' <summary>
    ''' Runs once per type before first use, so the two process-wide handlers are attached once
    ''' however many instances exist.
    ''' </summary>
    Shared Sub New()
        AddHandler SQLiteConnection.Changed, Sub(s, e) If e.EventType = SQLiteConnectionEventType.Opened Then AfterSucesfullConnectionOpen?.Invoke(CType(s, SQLiteConnection))
        ' The kept connections close before the process ends: left to the runtime's clean-up, they crash it now and then.
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Array.ForEach(m_DbConnections.Values.ToArray(), Sub(c) c.Dispose())
    End Sub

#End Region

#Region " Methods "

    Public Sub New(ByVal connectionid As String)

        m_connectionid = connectionid


        ' The hook is shared, so each construction replaces it. The body uses only the connection
        ' passed in, so every instance installs the same behaviour.
        AfterSucesfullConnectionOpen =
            Sub(_cnn As SQLiteConnection)

                ' The module and the extensions share one Try. The first failure skips every step
                ' after it and is passed to the debug exception handler.
                Try

                    Dim defaultModules As ParsingModule = New ParsingModule

                    _cnn.CreateModule(defaultModules)

                    ' By its full path beside the assembly: a bare name makes the Linux loader look for "SQLite.Interop.dll.so".
                    ' Only the extensions the shipped native library exports.
                    Dim interop = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SQLite.Interop.dll")
                    _cnn.LoadExtension(interop, "sqlite3_regexp_init")
                    _cnn.LoadExtension(interop, "sqlite3_percentile_init")
                    _cnn.LoadExtension(interop, "sqlite3_totype_init")
                    _cnn.LoadExtension(interop, "sqlite3_zipfile_init") 'enables zip/unzip functions
                    _cnn.LoadExtension(interop, "sqlite3_fts5_init")

                Catch ex As Exception

                    GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)

                End Try

                ' Kept apart from the block above so function binding still runs when an extension
                ' fails. Its own failures are ignored.
                Try

                    SQLiteExtensions.Helpers.BindAllFunction(_cnn)

                Catch ex As Exception

                End Try

            End Sub

    End Sub

    Private Shared m_DbConnections As New ConcurrentDictionary(Of String, SQLiteConnection)

    Public Overrides Function GetData(ByVal Command As String) As Object

        Output.Length = 0

        ' DatabaseFile and Password, when non-empty, override what ConnectionString says. Example:
        ' the default "Data Source=:memory:" with DatabaseFile "c:\a.db" yields a string whose
        ' data source is c:\a.db, not memory.
        Dim ConnBuilder As New SQLiteConnectionStringBuilder(ConnectionString)

        If Not String.IsNullOrEmpty(DatabaseFile) Then ConnBuilder.DataSource = DatabaseFile

        If Not String.IsNullOrEmpty(Password) Then ConnBuilder.Password = Password

        Dim connstr As String = ConnBuilder.ToString()

        ' The key includes the connection id, so two sources with identical settings but different
        ' ids get separate connections. The trace handler is attached only when a connection is
        ' first created for a key.
        Dim DbConnection As SQLiteConnection =
            m_DbConnections.GetOrAdd(
            m_connectionid.ToString() + "_" + connstr, Function(s)
                                                           Dim _cnn As New SQLiteConnection(connstr) With {
                                                             .Tag = m_connectionid
                                                         }
                                                           AddHandler _cnn.Trace, Sub(sender As Object, e As TraceEventArgs)
                                                                                      Output.AppendLine(e?.Statement)
                                                                                  End Sub
                                                           Return _cnn
                                                       End Function
                                                       )

        ' A cached connection may still be open from an earlier call. Only a closed one is
        ' reopened, and reopening fires the open hook again.
        If DbConnection.State = Data.ConnectionState.Closed Then DbConnection.Open()

        Using DbCommand As IDbCommand = DbConnection.CreateCommand()

            DbCommand.CommandText = Command
            DbCommand.CommandTimeout = CommandTimeout

            Using DbDataAdapter As New SQLiteDataAdapter(CType(DbCommand, SQLiteCommand))

                Dim DtResult As New DataSet()

                ' Fill adds one DataTable per result set the command returns.
                DbDataAdapter.Fill(DtResult)

                ' Closing here keeps the connection in the dictionary, and the next call with the
                ' same key reopens it.
                If CloseConnection Then DbConnection.Close()

                Return DtResult
            End Using
        End Using

    End Function

#End Region

End Class
