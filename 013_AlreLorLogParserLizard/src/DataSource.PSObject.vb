' Defines the common base for the data sources: each overrides GetData to run a command and return
' its result, writing server messages into the shared Output buffer. A helper derives a table name
' from a reader's schema.
Imports System.Data.SqlServerCe
Imports System.Management.Automation
Imports System.ComponentModel
Imports MySql.Data.MySqlClient
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports AlreLor.ApplicationBuildingBlocksCS

Public MustInherit Class OtherDataSourceBase

    ''' <summary>
    ''' ReadOnly fixes the builder instance, not its contents; subclasses clear it with Length = 0
    ''' at the start of each call.
    ''' </summary>
    Public ReadOnly Output As New Text.StringBuilder

    Public MustOverride Function GetData(Command As String) As Object

    Protected Function GetDataTableName(rdr As System.Data.Common.DbDataReader, Optional defaultName As String = "DataTable") As String
        Dim DataTableName As String = defaultName
        Try
            Dim dt As DataTable = rdr?.GetSchemaTable()
            For i As Integer = 0 To dt?.Rows?.Count - 1
                ' Returns the first non-blank BaseTableName among the schema rows; any exception
                ' is swallowed, leaving the default or the last value read.
                DataTableName = rdr?.GetSchemaTable()?.Rows(i)?.Item("BaseTableName")?.ToString()
                If String.IsNullOrWhiteSpace(DataTableName) = False Then
                    Return DataTableName
                End If
            Next
        Catch ex As Exception
        End Try
        If String.IsNullOrEmpty(DataTableName) Then Return defaultName
        Return DataTableName
    End Function


End Class
