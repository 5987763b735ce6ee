' Runs a command against MySQL and returns its result sets as a DataSet, one table each. Server
' messages are written to Output, one line per error with its level, message and code.
Imports System.ComponentModel
Imports MySql.Data.MySqlClient


Public Class MySqlDataSource
    Inherits OtherDataSourceBase

    <Description("My SQL Connection string. Ex: Server=localhost;Port=3306;Database=dbasename;Uid=root;Pwd=myPassword;")>
    <DefaultValue("")>
    <YAXLib.YAXCustomSerializer(GetType(Serialization.YAXLibEncrypted))>
    Public Property DbConnectionString As String = ""

    <Description("Command execution timeout in seconds")>
    <DefaultValue(60)>
    Public Property CommandTimeout As Integer = 60

    Public Overrides Function GetData(Command As String) As Object

        ' Cleared per call, so Output holds only this command's messages.
        Output.Length = 0

        Using DbConnection As New MySqlConnection(DbConnectionString)

            AddHandler DbConnection.InfoMessage, Sub(s As Object, e As MySqlInfoMessageEventArgs)
                                                     For Each node As MySqlError In e.errors
                                                         Output.AppendLine($"{node.Level}: {node.Message} (Code: {node.Code})")
                                                     Next
                                                 End Sub


            Dim DbCmd As MySqlCommand = DbConnection.CreateCommand
            DbCmd.CommandText = Command
            DbCmd.CommandTimeout = Me.CommandTimeout

            Dim DbAdaptr As New MySqlDataAdapter(DbCmd)
            Dim dS As New Data.DataSet
            ' Fill opens the still-closed connection itself and closes it afterwards; the Using
            ' block disposes it either way.
            DbAdaptr.Fill(dS)

            Return dS


        End Using

    End Function
End Class
