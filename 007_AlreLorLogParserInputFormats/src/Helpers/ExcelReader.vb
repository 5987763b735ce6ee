Imports System.Data.OleDb

Namespace Helpers
    ''' <summary>
    ''' Reads the worksheets of an Excel file through the OLE DB Excel provider. HDR and IMEX of
    ''' the connection follow hasHeaders and hasMixedData.
    ''' </summary>
    Public Class ExcelReader
        ''' <summary>
        ''' Built once in the constructor. Each call below opens its own connection with it, so no
        ''' connection stays open between calls.
        ''' </summary>
        Private ReadOnly m_connectionString As String

        Public Sub New(fileName As String, hasHeaders As Boolean, hasMixedData As Boolean)
            m_connectionString = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={fileName};Extended Properties=""Excel 12.0;HDR={If(hasHeaders, "Yes", "No")};IMEX={If(hasMixedData, 1, 0)}"""
        End Sub

        Public Function GetWorksheetList() As String()
            Using cn As New OleDbConnection(m_connectionString)
                cn.Open()
                ' The Tables schema lists every table the provider exposes for the workbook, and
                ' TABLE_NAME holds the names GetWorksheet accepts inside its brackets.
                Dim schema = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
                Return schema.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TABLE_NAME"))).ToArray()
            End Using
        End Function

        Public Function GetColumnsList(sheet As String) As String()
            ' Loads the whole sheet just to read its column names. With HDR=No these are the
            ' provider's generated names, not the first row.
            Return GetWorksheet(sheet).Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray()
        End Function

        Public Function GetWorksheet(sheet As String) As DataTable
            Dim dt As New DataTable(sheet)
            ' The adapter opens and closes its own connection during Fill.
            Using da As New OleDbDataAdapter($"SELECT * FROM [{sheet}]", m_connectionString)
                da.Fill(dt)
            End Using
            Return dt
        End Function
    End Class
End Namespace
