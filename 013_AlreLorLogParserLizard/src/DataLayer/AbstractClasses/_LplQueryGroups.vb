Imports System.Data.SqlClient
Imports System.Collections.Specialized
Imports MyGeneration.dOOdads

Namespace DataLayer.AbstractClasses
    ''' <summary>
    ''' The data-access entity for the tbLplQueryGroups table, laid out like _LplQuries: typed fld_
    ''' and text sfld_ properties, loading and saving through the table's stored procedures.
    ''' </summary>
    Public MustInherit Class _LplQueryGroups
        Inherits SqlClientEntity

        ''' <summary>
        ''' The base entity queries and maps the same table name, and ConnectionStringConfig is the
        ''' key under which the connection string is found in configuration.
        ''' </summary>
        Public Sub New()
            Me.QuerySource = "tbLplQueryGroups"
            Me.MappingName = "tbLplQueryGroups"
            Me.ConnectionStringConfig = "DbConnectionString_LogParserLizard"
        End Sub

        Public Overrides Sub AddNew()
            ' The four-column schema is built only when no table exists yet; an entity that has
            ' already loaded rows keeps the columns its stored procedure returned.
            If Me.DataTable Is Nothing Then
                Me.DataTable = New DataTable()
                With Me.DataTable.Columns
                    .Add(New DataColumn(ColumnNames.QueryGroupGUID, GetType(System.Guid)))
                    .Add(New DataColumn(ColumnNames.QueryGroupName, GetType(String)))
                    .Add(New DataColumn(ColumnNames.Flags, GetType(Integer)))
                    .Add(New DataColumn(ColumnNames.MetaData, GetType(String)))
                End With
            End If
            ' The row is added to the table and made current before any field is set, because
            ' every fld_ setter writes into the current DataRow.
            Dim newRow As DataRow = Me.DataTable.NewRow()
            Me.DataTable.Rows.Add(newRow)
            Me.DataRow = newRow
            ' Each new group gets a fresh GUID key and Flags 0, while the name and metadata stay
            ' DBNull until they are assigned.
            Me.fld_QueryGroupGUID = System.Guid.NewGuid
            Me.fld_Flags = 0
        End Sub

        Protected Overrides Function GetInsertCommand() As System.Data.IDbCommand
            Return CreateCommand("proc_tbLplQueryGroups_Insert", True)
        End Function

        Protected Overrides Function GetUpdateCommand() As System.Data.IDbCommand
            Return CreateCommand("proc_tbLplQueryGroups_Update", True)
        End Function

        Protected Overrides Function GetDeleteCommand() As System.Data.IDbCommand
            Return CreateCommand("proc_tbLplQueryGroups_Delete", False)
        End Function

        ''' <summary>
        ''' Insert and update bind all four columns and delete binds only the key, all read from the
        ''' Current row version so edited values are sent.
        ''' </summary>
        Private Function CreateCommand(proc As String, allColumns As Boolean) As SqlCommand
            Dim cmd As New SqlCommand With {.CommandType = CommandType.StoredProcedure, .CommandText = "[" + Me.SchemaStoredProcedure + proc + "]"}
            ' Each Parameters getter creates a new SqlParameter, so every command owns separate
            ' instances; a SqlParameter can belong to only one parameter collection at a time.
            Dim params = If(allColumns, {Parameters.QueryGroupGUID, Parameters.QueryGroupName, Parameters.Flags, Parameters.MetaData}, {Parameters.QueryGroupGUID})
            For Each p As SqlParameter In params
                cmd.Parameters.Add(p)
                ' The source column is the parameter name without its leading "@", so
                ' "@QueryGroupName" binds to the QueryGroupName column; a renamed parameter would
                ' no longer match its column.
                p.SourceColumn = p.ParameterName.Substring(1)
                p.SourceVersion = DataRowVersion.Current
            Next
            Return cmd
        End Function

        Public Sub CopyRowValues(ByVal source As _LplQueryGroups)
            CopyRowValues(source.DataRow)
        End Sub

        ''' <summary>
        ''' Only columns that exist in the source row's table are copied, so a row from a narrower
        ''' table leaves the other fields unchanged, and DBNull values are copied as they are.
        ''' </summary>
        Public Sub CopyRowValues(ByVal source As DataRow)
            For Each col In {ColumnNames.QueryGroupGUID, ColumnNames.QueryGroupName, ColumnNames.Flags, ColumnNames.MetaData}
                If Not source.Table.Columns.IndexOf(col) < 0 Then Me.SetColumn(col, source(col))
            Next
        End Sub

        Public Function LoadAll() As Boolean
            ' Nothing is passed as the parameter list because this procedure takes no arguments,
            ' and the Boolean result comes straight from LoadFromSql.
            Return MyBase.LoadFromSql("[" + Me.SchemaStoredProcedure + "proc_tbLplQueryGroups_LoadAll]", Nothing)
        End Function

        Public Overridable Function LoadBy_PrimaryKey(ByVal QueryGroupGUID As System.Guid) As Boolean
            Dim paramList As New ListDictionary()
            paramList.Add(Parameters.QueryGroupGUID, QueryGroupGUID)
            ' This call and LoadBy_QueryGroupGUID send the same single GUID parameter but run
            ' different stored procedures.
            Return MyBase.LoadFromSql("[" + Me.SchemaStoredProcedure + "proc_tbLplQueryGroups_LoadByPrimaryKey]", paramList)
        End Function

        Public Overridable Function LoadBy_QueryGroupGUID(ByVal QueryGroupGUID As System.Guid) As Boolean
            Dim paramList As New ListDictionary()
            paramList.Add(Parameters.QueryGroupGUID, QueryGroupGUID)
            Return MyBase.LoadFromSql("[" + Me.SchemaStoredProcedure + "proc_tbLplQueryGroups_LoadByQueryGroupGUID]", paramList)
        End Function

        ''' <summary>
        ''' Linear scans from the first row; on a match the matching row is left current.
        ''' </summary>
        Public Function FindBy_QueryGroupGUID(ByVal QueryGroupGUID As System.Guid) As Boolean
            ' The RowCount check skips Rewind on an empty entity; when nothing matches, the loop
            ' stops at EOF, so the fld_ values must not be read after a False result.
            If Me.RowCount > 0 Then
                Me.Rewind()
                Do While Not Me.EOF
                    If Me.fld_QueryGroupGUID = QueryGroupGUID Then Return True
                    Me.MoveNext()
                Loop
            End If
            Return False
        End Function

        Public Function FindBy_QueryGroupName(ByVal QueryGroupName As String) As Boolean
            If Me.RowCount > 0 Then
                Me.Rewind()
                Do While Not Me.EOF
                    ' The first match returns, so with duplicate names the earliest row becomes
                    ' current; VB string "=" decides the equality.
                    If Me.fld_QueryGroupName = QueryGroupName Then Return True
                    Me.MoveNext()
                Loop
            End If
            Return False
        End Function

        Public Overridable Property fld_QueryGroupGUID As System.Guid
            Get
                Return MyBase.GetGuid(ColumnNames.QueryGroupGUID)
            End Get
            Set(ByVal Value As System.Guid)
                MyBase.SetGuid(ColumnNames.QueryGroupGUID, Value)
            End Set
        End Property

        Public Overridable Property fld_QueryGroupName As String
            Get
                Return MyBase.GetString(ColumnNames.QueryGroupName)
            End Get
            Set(ByVal Value As String)
                MyBase.SetString(ColumnNames.QueryGroupName, Value)
            End Set
        End Property

        Public Overridable Property fld_Flags As Integer
            Get
                Return MyBase.GetInteger(ColumnNames.Flags)
            End Get
            Set(ByVal Value As Integer)
                MyBase.SetInteger(ColumnNames.Flags, Value)
            End Set
        End Property

        Public Overridable Property sfld_QueryGroupName As String
            Get
                ' A DBNull name reads as "" here, while fld_QueryGroupName returns the raw value.
                Return If(Me.IsColumnNull(ColumnNames.QueryGroupName), String.Empty, MyBase.GetStringAsString(ColumnNames.QueryGroupName))
            End Get
            Set(ByVal Value As String)
                ' In VB, String.Empty = Nothing is True, so both "" and Nothing store DBNull; a
                ' blank name and a missing name are therefore saved the same way.
                If String.Empty = Value Then Me.SetColumnNull(ColumnNames.QueryGroupName) Else fld_QueryGroupName = Value
            End Set
        End Property

        Public Overridable Property sfld_MetaData As String
            Get
                Return If(Me.IsColumnNull(ColumnNames.MetaData), String.Empty, MyBase.GetStringAsString(ColumnNames.MetaData))
            End Get
            Set(ByVal Value As String)
                ' MetaData follows the same rule: "" or Nothing become DBNull, and any other text
                ' is stored as it is.
                If String.Empty = Value Then Me.SetColumnNull(ColumnNames.MetaData) Else MyBase.SetString(ColumnNames.MetaData, Value)
            End Set
        End Property

        ''' <summary>
        ''' These names must match the DataTable columns, the columns the stored procedures return,
        ''' and the parameter names without "@".
        ''' </summary>
        Public Class ColumnNames
            Public Const QueryGroupGUID As String = "QueryGroupGUID"
            Public Const QueryGroupName As String = "QueryGroupName"
            Public Const Flags As String = "Flags"
            Public Const MetaData As String = "MetaData"
        End Class

        ''' <summary>
        ''' The sizes limit what each parameter sends: the name is NVarChar of 255 characters, and
        ''' the metadata is NText with Int32.MaxValue as its size.
        ''' </summary>
        Protected Class Parameters
            Public Shared ReadOnly Property QueryGroupGUID As SqlParameter
                Get
                    Return New SqlParameter("@QueryGroupGUID", SqlDbType.UniqueIdentifier, 0)
                End Get
            End Property
            Public Shared ReadOnly Property QueryGroupName As SqlParameter
                Get
                    Return New SqlParameter("@QueryGroupName", SqlDbType.NVarChar, 255)
                End Get
            End Property
            Public Shared ReadOnly Property Flags As SqlParameter
                Get
                    Return New SqlParameter("@Flags", SqlDbType.Int, 0)
                End Get
            End Property
            Public Shared ReadOnly Property MetaData As SqlParameter
                Get
                    Return New SqlParameter("@MetaData", SqlDbType.NText, Int32.MaxValue)
                End Get
            End Property
        End Class
    End Class
End Namespace
