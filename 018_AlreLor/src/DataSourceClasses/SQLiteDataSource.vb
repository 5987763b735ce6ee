' Runs SQL text against SQLite and returns the results as a DataSet, reusing one connection per
' pair of connection id and connection string across all instances. GetData looks up or creates
' that connection in a shared dictionary, opens it if closed and leaves it open, so an in-memory
' database keeps its contents between calls with the same key. Separately, native libraries can be
' preloaded from an x64 or x86 subfolder chosen by process bitness.
Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.IO
Imports System.Runtime.InteropServices
Imports AlreLor.Utilities


Namespace DataSourceClasses

    Public Class SQLiteDataSource
        Inherits DataSourceBase

        Private Declare Auto Function LoadLibrary Lib "kernel32.dll" (libname As String) As IntPtr

        Public Shared Sub LoadNativeAssemblies(rootApplicationPath As String)
            Try
                ' A pointer size above four bytes means a 64-bit process, so the x64 folder is
                ' used.
                Dim nativeBinaryPath = If(IntPtr.Size > 4, Path.Combine(rootApplicationPath, "x64\"), Path.Combine(rootApplicationPath, "x86\"))
                LoadNativeAssembly(nativeBinaryPath, "msvcr120.dll")
                LoadNativeAssembly(nativeBinaryPath, "SqlServerSpatial140.dll")
            Catch ex As Exception
                ' Load failures are swallowed unless a debugger is attached.
                If Debugger.IsAttached Then Throw
            End Try
        End Sub

        Private Shared Sub LoadNativeAssembly(nativeBinaryPath As String, assemblyName As String)
            Dim libraryPath = Path.Combine(nativeBinaryPath, assemblyName)
            Dim ptr As IntPtr = LoadLibrary(libraryPath)

            ' LoadLibrary returns a null handle on failure; the Win32 error code is added to the
            ' message.
            If ptr = IntPtr.Zero Then
                Throw New Exception(String.Format("Error loading {0} (ErrorCode: {1})", assemblyName, Marshal.GetLastWin32Error()))
            End If
        End Sub


        ''' <summary>
        ''' Runs the preload once, on first read of Value, and caches True.
        ''' </summary>
        Public Shared m_loadExternalLibs As Lazy(Of Boolean) =
            New Lazy(Of Boolean)(Function()
                                     SqlServerDataSource.LoadNativeAssemblies(AppDomain.CurrentDomain.BaseDirectory)
                                     Return True
                                 End Function)

        ''' <summary>
        ''' Default id for the parameterless constructor; instances with equal id and connection
        ''' string share one connection.
        ''' </summary>
        Private m_connectionid As Integer = -100
        Private Shared m_DbConnections As New LockingConcurrentDictionary(Of String, SQLiteConnection)(Function(x)
                                                                                                           ' Keys are built as id, "_", connection string; an
                                                                                                           ' integer id has no underscore, so everything after
                                                                                                           ' the first one is the connection string, e.g.
                                                                                                           ' "5_Data Source=:memory:;" yields "Data
                                                                                                           ' Source=:memory:;".
                                                                                                           Dim connStr = x.Substring(x.IndexOf("_") + 1)
                                                                                                           Return New SQLiteConnection(connStr)
                                                                                                       End Function)

        Public Sub New()
            DbConnectionString = "Data Source=:memory:;Version=3;New=True;"
        End Sub

        Public Sub New(connectionid As Integer)
            DbConnectionString = "Data Source=:memory:;Version=3;New=True;"
            m_connectionid = connectionid
        End Sub

        <Description("Database connection string. Ex: Data Source=:memory:;Version=3;New=True;")>
        Property DbConnectionString As String

        <Description("Command execution timeout in seconds")>
        <DefaultValue(300)>
        Public Property CommandTimeout As Integer = 300


        Public Overrides Function GetData(Command As String) As Object

            Output.Length = 0

            Dim sqlCon = m_DbConnections.GetOrAdd(m_connectionid.ToString & "_" & DbConnectionString)
            Using sccmd As SQLiteCommand = sqlCon.CreateCommand
                sccmd.CommandText = Command
                sccmd.CommandTimeout = Me.CommandTimeout

                Try
                    ' Only a closed connection is opened; it is not closed here because it is
                    ' shared through the cache.
                    If sqlCon.State = ConnectionState.Closed Then sqlCon.Open()
                Catch ex As SQLiteException
                    Throw
                End Try

                Using sccomm As New SQLiteDataAdapter(sccmd)
                    ' Upsert with AcceptChangesDuringFill leaves filled rows Unchanged; Fill adds
                    ' one table per result set returned.
                    sccomm.FillLoadOption = LoadOption.Upsert
                    sccomm.AcceptChangesDuringFill = True
                    Dim scds As New DataSet
                    sccomm.Fill(scds)
                    Return scds
                End Using
            End Using

        End Function

    End Class
End Namespace
