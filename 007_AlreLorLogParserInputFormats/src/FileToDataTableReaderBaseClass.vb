Imports System.ComponentModel
Imports AlreLor.Data
Imports AlreLor.LogParser.InputFormats.Helpers
Imports g = AlreLor.CommonServiceProviders

''' <summary>
''' Base class for input formats that load data into a DataTable and then iterate over records. Useful for file formats
''' that are easier to read in full (eg. xml, json, yaml, etc) and then process as a table. This class handles the boilerplate 
''' code for schema identification and record iteration, and derived classes only need to implement the LoadDataTable method
''' to load the data from the input stream into the DataTable.
''' </summary>
Public MustInherit Class FileToDataTableReaderBaseClass
Implements ILogParserInputContext

	''' <summary>
	''' m_currentRecord is the index of the current row. The table holds the rows of one file at a
	''' time.
	''' </summary>
	Protected m_dt As DataTable = Nothing
	Private m_currentRecord As Integer = 0
	Protected _files As System.Collections.Generic.Queue(Of String) = Nothing

	<DefaultValue(0)>
	<Description("Recursion depth. 0 disables subdirectory traversal; -1 enables unlimited traversal; positive values limit traversal to the specified depth.")>
	Public Property Recurse As Integer = 0

	Public Sub CloseInput(abort As Boolean) Implements ILogParserInputContext.CloseInput
		m_dt.Dispose()
	End Sub

	Public Function GetFieldCount() As Integer Implements ILogParserInputContext.GetFieldCount
		Return m_dt.Columns.Count
	End Function

	Public Function GetFieldName(index As Integer) As String Implements ILogParserInputContext.GetFieldName
		Return m_dt.Columns(index).ColumnName
	End Function

	Public Function GetFieldType(index As Integer) As Integer Implements ILogParserInputContext.GetFieldType
		Dim ft = FieldType.String
		If m_dt.Columns(index).DataType Is GetType(Integer) OrElse m_dt.Columns(index).DataType Is GetType(Long) Then
			ft = FieldType.Integer
		ElseIf m_dt.Columns(index).DataType Is GetType(DateTime) Then
			ft = FieldType.Timestamp
		ElseIf m_dt.Columns(index).DataType Is GetType(Double) OrElse m_dt.Columns(index).DataType Is GetType(Single) OrElse m_dt.Columns(index).DataType Is GetType(Decimal) Then
			ft = FieldType.Real
		End If
		Return ft

	End Function

	Public Function GetValue(index As Integer) As Object Implements ILogParserInputContext.GetValue
		Dim dtr As DataRow
		dtr = m_dt.Rows(m_currentRecord)
		If IsDBNull(dtr.Item(index)) Then
			Return Nothing
		Else
			Return dtr.Item(index)
		End If
	End Function

	Protected Sub New()

	End Sub

	Public Sub OpenInput(from As String) Implements ILogParserInputContext.OpenInput
		Try
			' Expands from into a queue of files, descending into subfolders as Recurse allows.
			' The table is created at once so the schema is known before the first read.
			Dim mfr = New MultiFileReader(from, 0, System.Text.Encoding.UTF8.CodePage, Recurse, False)
			_files = mfr.Files
			m_dt = CreateDataTable()
			m_currentRecord = -1
		Catch ex As Exception
			g.ExceptionHandler.HandleAppException($"Failed to open input: {ex.Message}", ex)
			Throw
		End Try

	End Sub
	Public Function ReadRecord() As Boolean Implements ILogParserInputContext.ReadRecord
		Try
			If m_dt Is Nothing Then
				m_dt = CreateDataTable()
				m_currentRecord = -1
			End If

			' Loads the next file when the current row is the last one or the table is empty. At
			' start the index is -1, so an empty table loads and a table that CreateDataTable
			' filled is read from its first row.
			If m_currentRecord >= m_dt.Rows.Count - 1 Then


				If _files.Count > 0 Then
					m_dt.Rows.Clear()

					' Files that yield no rows are skipped. LoadDataTable must add its rows to
					' m_dt, which was cleared so it holds only the new file's rows.
					Do
						LoadDataTable(_files.Dequeue())
					Loop Until m_dt.Rows.Count > 0 Or _files.Count = 0
					' Ends only when every remaining file was empty.
					If m_dt.Rows.Count = 0 AndAlso _files.Count = 0 Then Return False

					m_currentRecord = 0
					Return True
				Else
					' No more files or records
					Return False
				End If
			End If
			' Moves to the next row of the same file.
			m_currentRecord += 1
			Return True
		Catch ex As Exception

			' The error is logged and rethrown. This class has no error budget.
			g.ExceptionHandler.HandleAppException("Log Parser plugin error in ReadRecord: ", ex)
			Throw
		End Try

	End Function

	Protected MustOverride Function CreateDataTable() As DataTable

	Protected MustOverride Sub LoadDataTable(fname As String)

	Public MustOverride Function GetInputTypeCode() As String Implements ILogParserInputContext.GetInputTypeCode

End Class
