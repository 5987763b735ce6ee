Imports System.ComponentModel
Imports System.Security.Permissions
Imports AlreLor.LogParser.InputFormats.Helpers

Public Class ExcelFileInput
  Inherits FileToDataTableReaderBaseClass
  Public Overrides Function GetInputTypeCode() As String
    Return "Excel"
  End Function

  Sub New()
    MyBase.New()
    HasHeaders = True
    HasMixedData = True
  End Sub

  <Description("True if the spreadsheet contains header rows; false otherwise. Default is True."), DefaultValue(True)>
  Public Property HasHeaders As Boolean

  <Description("True to read columns with mixed data types as text; false otherwise. Default is True."), DefaultValue(True)>
  Public Property HasMixedData As Boolean

  Protected Overrides Function CreateDataTable() As DataTable
    m_dt = New DataTable
    m_dt.Columns.Add(New DataColumn("File"))
    m_dt.Columns.Add(New DataColumn("Sheet"))
    m_dt.Columns.Add(New DataColumn("SheetId", GetType(Integer)))
    m_dt.Columns.Add(New DataColumn("RecordNumber", GetType(Integer)))

    'Add the file column list to instrument the file origin of each record
    'Add the columns of the spread sheet
    'Read file list,
    Dim reader As ExcelReader

    ' The columns are the union over every file and worksheet, so rows from any of them fit one
    ' table. Tag columns come first, then other names in first-seen order.
    For Each file In _files
      reader = New ExcelReader(file, HasHeaders, HasMixedData)

      'in each file there may be multiple worksheets
      'iterate over worksheets 
      Dim data As String()

      data = reader.GetWorksheetList

      'get all columns from all worksheets and them to the DataTable
      For Each s In data
        Dim cl As String() = reader.GetColumnsList(s)

        'add columns
        For Each col In cl
          ' Columns with the same name in different sheets or files share one column.
          If m_dt.Columns.IndexOf(col) < 0 Then m_dt.Columns.Add(New DataColumn(col))
        Next
      Next

    Next

    Return m_dt
  End Function

  Protected Overrides Sub LoadDataTable(fname As String)
    'read spreadsheet and load into the data table
    m_dt.Rows.Clear()
    ' Rows are cleared on each call, so the table holds only this file's rows.
    Dim ex = New ExcelReader(fname, Me.HasHeaders, Me.HasMixedData)

    Dim data = ex.GetWorksheetList

    ' SheetId counts sheets from 1 in GetWorksheetList order. RecordNumber restarts at 1 for
    ' each sheet.
    Dim worksheetCount = 1
    'read data from each worksheet
    For Each sheetname In data

      'load worksheet
      Dim worksheet As DataTable = ex.GetWorksheet(sheetname)

      'iterate over rows in worksheet
      Dim rowcount = 1
      For Each row As DataRow In worksheet.Rows
        'new row
        Dim dr = m_dt.NewRow
        dr("File") = fname
        dr("Sheet") = worksheet.TableName
        dr("SheetId") = worksheetCount
        dr("RecordNumber") = rowcount

        For Each col As DataColumn In worksheet.Columns
          ' This column exists only if CreateDataTable scanned the same file with the same
          ' HasHeaders and HasMixedData. Otherwise the assignment throws ArgumentException.
          dr(col.ColumnName) = row(col)
        Next

        'add row to data table
        m_dt.Rows.Add(dr)
        rowcount += 1
      Next
      worksheetCount += 1
    Next
  End Sub
End Class
