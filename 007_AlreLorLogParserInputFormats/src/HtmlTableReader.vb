Option Compare Text
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports AlreLor.ApplicationBuildingBlocks

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class HtmlTableReader
  Inherits FileToDataTableReaderBaseClass
  Public Overrides Function GetInputTypeCode() As String
    Return "HtmlTable"
  End Function

  Sub New()
    MyBase.New()
    FirstRowIsHeader = False
    TableId = ""
    m_currentFile = 0
  End Sub

  <Description("True if the first row contains headers; false otherwise. If the table contains TH tags, those cells are treated as headers. Default is False."), DefaultValue(False)>
  Public Property FirstRowIsHeader As Boolean

  <Description("Read data only from the table with this TableId and ignore all other tables in the HTML. Useful when tables are used for page layout. Default is an empty string."), DefaultValue("")>
  Public Property TableId As String

  Private m_currentFile As Integer

  Protected Overrides Function CreateDataTable() As DataTable
    'the html file may have 0 or more tables
    'the system will collect all tables in the file and merge into a single output table

    m_currentFile = 0
    m_dt = New DataTable

    'Add the file column list to instrument the file origin of each record

    m_dt.Columns.Add(New DataColumn("ParsedFile"))
    m_dt.Columns.Add(New DataColumn("TableId"))
    m_dt.Columns.Add(New DataColumn("RecordNumber", GetType(Integer)))

    'parse the first file and load columns
    m_currentFile = 0
    ' An HTML table's columns are known only after parsing it, so rows are loaded here and
    ' columns are added as they are found. An empty file list fails on this index.
    LoadDataTable(_files(0))

    Return m_dt
  End Function


  Protected Overrides Sub LoadDataTable(fname As String)
    ' Counts calls. CreateDataTable already loads the first file as call 1, so call 2 returns
    ' without clearing or reading, and those rows are kept.
    m_currentFile += 1

    'support for a single file only
    'read the file if and only if this is the 1st time the file is being read
    'do not read the file a second time
    If m_currentFile = 2 Then Exit Sub

    m_dt.Clear()
    Dim ds = GetTablesFromHtmlPage(fname)

    Dim table_count = 1
    'Add rows
    For Each table As DataTable In ds.Tables

      ' Unnamed tables get the DataSet's default names (Table1, Table2, ...) in page order, and
      ' TableId is compared with those. Option Compare Text makes the comparison
      ' case-insensitive. An empty TableId keeps every table.
      If TableId <> "" AndAlso table.TableName <> TableId Then
        table_count += 1
        Continue For
      End If

      For Each col As DataColumn In table.Columns
        Dim newcol As DataColumn = m_dt.Columns(col.ColumnName)
        If newcol Is Nothing Then
          ' Columns with the same name in different tables are merged into one. The first
          ' table's data type wins, and all parsed columns are String.
          newcol = m_dt.Columns.Add(col.ColumnName, col.DataType)
        End If
      Next

      Dim recno As Integer = 1
      For Each row As DataRow In table.Rows
        Dim newrow As DataRow = m_dt.NewRow
        newrow("ParsedFile") = fname
        newrow("TableId") = table.TableName
        newrow("RecordNumber") = recno
        For Each col As DataColumn In table.Columns
          newrow(col.ColumnName) = row(col)
        Next
        m_dt.Rows.Add(newrow)
        recno += 1
      Next
      table_count += 1
    Next

  End Sub

  Private Function GetTablesFromHtmlPage(strURL As String) As DataSet
    Dim strHTML As String

    ' Only http and https addresses, in any letter case, are downloaded. Anything else is read
    ' as a local path.
    If strURL.StartsWith("HTTP://", StringComparison.OrdinalIgnoreCase) OrElse
       strURL.StartsWith("HTTPS://", StringComparison.OrdinalIgnoreCase) Then
      Using client As New WebClient()
        strHTML = client.DownloadString(strURL)
      End Using
    Else
      strHTML = File.ReadAllText(strURL)
    End If

    Return ConvertHTMLTablesToDataSet(strHTML)

  End Function

  Private Function ConvertHTMLTablesToDataSet(HTML As String) As DataSet
    Dim ds As DataSet = New DataSet()

    Dim dt As DataTable = Nothing
    Dim dr As DataRow = Nothing
    Dim dc As DataColumn = Nothing
    ' Singleline lets . cross line breaks. The lazy .*? ends each match at the first closing tag
    ' of that kind.
    Dim TableExpression As String = "<table[^>]*>(.*?)</table>"
    Dim HeaderExpression As String = "<th[^>]*>(.*?)</th>"
    Dim RowExpression As String = "<tr[^>]*>(.*?)</tr>"
    Dim ColumnExpression As String = "<td[^>]*>(.*?)</td>"
    Dim HeadersExist As Boolean = False
    Dim iCurrentColumn As Integer = 0
    Dim iCurrentRow As Integer = 0

    ' Get a match for all the tables in the HTML
    Dim Tables As MatchCollection = Regex.Matches(HTML, TableExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)

    ' Loop through each table element
    For Each Table As Match In Tables

      iCurrentRow = 0
      HeadersExist = False
      dt = New DataTable

      ' If there is a first row, check whether it is a <TH> row and add columns accordingly
      If Table.Value.IndexOf("<th", StringComparison.OrdinalIgnoreCase) >= 0 Then
        ' TH elements - use them as headers
        HeadersExist = True

        Dim Headers As MatchCollection = Regex.Matches(Table.Value, HeaderExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
        For Each Header As Match In Headers
          Dim header_text As String = HTMLToText(Header.Groups(1).ToString())
          Dim i = 0
          ' Duplicate header names get a numeric suffix, so A, A, A becomes A, A1, A2.
          While dt.Columns.IndexOf(header_text & If(i = 0, "", i)) >= 0
            i += 1
          End While

          dt.Columns.Add(header_text & If(i = 0, "", i))
        Next

      Else
        ' TH elements dont exist. If user wants to read the first row, count columns.
        If FirstRowIsHeader = False Then
          ' Get a column count - to generate artificial headers
          Dim ColumnCount As Integer = Regex.Matches(Regex.Matches(Regex.Matches(Table.Value, TableExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)(0).ToString(), RowExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)(0).ToString(), ColumnExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline).Count
          ' The names are Column 1 to Column n, where n is the TD count of the first row.
          For kount As Integer = 1 To ColumnCount
            dt.Columns.Add("Column " & kount)
          Next
          HeadersExist = True
        End If
      End If

      ' Get all rows
      Dim Rows As MatchCollection = Regex.Matches(Table.Value, RowExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
      For Each Row As Match In Rows

        ' Treat the first row as a header if user wants it
        If iCurrentRow = 0 AndAlso HeadersExist = False AndAlso FirstRowIsHeader = True Then
          ' Get all columns
          Dim Columns As MatchCollection = Regex.Matches(Row.Value, ColumnExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
          ' The first row's TD text becomes the column names, with the same suffixing. This row
          ' is not added as data.
          For Each Column As Match In Columns

            Dim header_text As String = HTMLToText(Column.Groups(1).ToString())
            Dim i = 0
            While dt.Columns.IndexOf(header_text & If(i = 0, "", i)) >= 0
              i += 1
            End While

            dt.Columns.Add(header_text & If(i = 0, "", i))

            iCurrentColumn += 1
          Next
          HeadersExist = True

          iCurrentRow += 1
        Else

          ' Add a new row
          If HeadersExist = True Then
            dr = dt.NewRow()

            ' Cells fill columns by position, so a row with fewer TDs leaves the later columns
            ' as DBNull.
            iCurrentColumn = 0

            ' Get all columns
            Dim Columns As MatchCollection = Regex.Matches(Row.Value, ColumnExpression, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
            For Each Column As Match In Columns
              If iCurrentColumn >= dt.Columns.Count Then Exit For
              ' Adding columns
              dr(iCurrentColumn) = HTMLToText(Column.Groups(1).ToString())
              iCurrentColumn += 1
            Next

            ' Adding rows
            If Columns.Count > 0 OrElse Not Regex.IsMatch(Row.Value, HeaderExpression, RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then dt.Rows.Add(dr)
          End If

          iCurrentRow += 1
        End If

      Next

      ' Every matched table is added, even one with no rows or columns, so the default numbering
      ' follows page order.
      ds.Tables.Add(dt)

    Next

    Return ds

  End Function
  ''' <summary>
  ''' Strips tags and decodes only the listed entities. Other entities stay as written.
  ''' </summary>
  Private Function HTMLToText(HTMLCode As String) As String
    ' Remove new lines since they are not visible in HTML
    HTMLCode = HTMLCode.Replace(vbCr, " ").Replace(vbLf, " ")

    ' Remove tab spaces
    HTMLCode = HTMLCode.Replace(vbTab, " ")

    ' Remove multiple white spaces from HTML
    HTMLCode = Regex.Replace(HTMLCode, "\s+", " ")

    ' Remove HEAD tag
    HTMLCode = Regex.Replace(HTMLCode, "<head.*?</head>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    ' Remove any JavaScript
    HTMLCode = Regex.Replace(HTMLCode, "<script.*?</script>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    ' Remove Comments
    HTMLCode = Regex.Replace(HTMLCode, "<!--(.*?)-->", String.Empty, RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    HTMLCode = Regex.Replace(HTMLCode, "<br>|<br\s|<p\s", vbCrLf & "$0", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    ' Remove All Tags
    Dim sb As New StringBuilder(Regex.Replace(HTMLCode, "<[^>]*>", ""))

    ' Replace special characters like &, <, >, " etc.
    Dim exprs() As String = {"&nbsp;", "&amp;", "&quot;", "&lt;", "&gt;", "&reg;", "&copy;", "&bull;", "&trade;"}
    Dim chars() As String = {" ", "&", """", "<", ">", "®", "©", "•", "™"}

    ' exprs and chars are parallel. Each entity maps to the character at the same index, so both
    ' arrays must keep the same length.
    For i As Integer = 0 To exprs.Length - 1
      sb.Replace(exprs(i), chars(i))
    Next

    Return sb.ToString()

  End Function
End Class
