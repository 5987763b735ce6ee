' Runs a command against a SQL Server Compact database file and returns the first result set as a
' DataTable. The connection string is built from ConnectionString, with DatabaseFile and Password
' replacing its data source and password when they are set. Info messages raised during the run
' are collected in Output, which is cleared at the start of each call.
Imports System.ComponentModel
Imports System.Data.SqlServerCe

Public Class MicrosoftSqlServerCompactDataSource
    Inherits OtherDataSourceBase

    <Description("The path of the Microsoft SQL Server Compact data source file. Don't set if present in connection string ")>
    <Category("Basic Settings")>
    <Editor(GetType(AlreLor.WinForms.PropertyGrid.PropertyHelper_SelectFile), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DatabaseFile As String = ""

    <Description("Password for protected data source file. Don't set if present in connection string ")>
    <Category("Basic Settings")>
    <PasswordPropertyText(True)>
    <YAXLib.YAXCustomSerializer(GetType(Serialization.YAXLibEncrypted))>
    Public Property Password As String = ""

    <Description("Microsoft SQL Server Compact Connection string. Ex: Data Source=MyData.sdf;File Mode=Read Only;Persist Security Info=False;")>
    <Category("Connection Settings Advanced")>
    <YAXLib.YAXCustomSerializer(GetType(Serialization.YAXLibEncrypted))>
    Public Property ConnectionString As String = ""

    Public Overrides Function GetData(Command As String) As Object

        Output.Length = 0

        ' Parsing the stored string first lets the two separate settings replace only their own
        ' keys while options such as File Mode are kept.
        Dim m_connectionstr As New SqlServerCe.SqlCeConnectionStringBuilder(ConnectionString)
        If String.IsNullOrEmpty(DatabaseFile) = False Then
            m_connectionstr.DataSource = DatabaseFile
        End If
        If String.IsNullOrEmpty(Password) = False Then
            m_connectionstr.Password = Password
        End If

        Using DbConnection As New SqlServerCe.SqlCeConnection(m_connectionstr.ToString())

            ' Each error in an info message becomes one line of Output.
            AddHandler DbConnection.InfoMessage, Sub(s As Object, e As SqlServerCe.SqlCeInfoMessageEventArgs)
                                                     For Each snqErr As SqlCeError In e.Errors
                                                         Output.AppendLine(snqErr.Message)
                                                     Next
                                                 End Sub

            Dim DbCmd As System.Data.IDbCommand = DbConnection.CreateCommand
            DbCmd.CommandText = Command
            DbConnection.Open()
            Dim Rdr = DirectCast(DbCmd.ExecuteReader(), SqlCeDataReader)

            ' Names the table after the first base table reported in the reader's schema, or the
            ' given default.
            Dim DataTableName As String = GetDataTableName(Rdr, "SQL Server Compact Data")

            Dim dt As New DataTable(DataTableName)

            ' Load takes the column names and types from the reader's schema and copies in the
            ' rows.
            dt.Load(Rdr)
            Rdr.Close()
            DbConnection.Close()
            Return dt
        End Using

    End Function

End Class
