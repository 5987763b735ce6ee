Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Text


''' <summary>
''' A class for creating Excel files
''' </summary>
Partial Public Class CreateExcelFile

    ''' <summary>
    ''' Creates the excel document.
    ''' </summary>
    ''' <param name="ds">The dataset.</param>
    ''' <param name="excelFilename">The excel filename.</param>
    ''' <returns><c>true</c> if Excel document was succesfully created, <c>false</c> otherwise</returns>
    Public Shared Function CreateExcelDocument(ds As DataSet, excelFilename As String) As Boolean
        ' Success is always reported as True; any failure in Create, writing or Save surfaces as
        ' an exception instead of a False result.
        Using document = SpreadsheetDocument.Create(excelFilename, SpreadsheetDocumentType.Workbook)
            WriteExcelFile(ds, document)
            document.Save()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Writes the excel file.
    ''' </summary>
    ''' <param name="ds">The dataset.</param>
    ''' <param name="spreadsheet">The spreadsheet.</param>
    Private Shared Sub WriteExcelFile(ds As DataSet, spreadsheet As SpreadsheetDocument)

        ' Create the Workbook
        spreadsheet.AddWorkbookPart()
        spreadsheet.WorkbookPart.Workbook = New Workbook()

        spreadsheet.WorkbookPart.Workbook.Append(New BookViews(New WorkbookView()))

        ' Cell StyleIndex values 1 to 7 set by the Append*Cell methods index into this
        ' stylesheet's cell formats, so the stylesheet must keep that order.
        Dim workbookStylesPart As WorkbookStylesPart = spreadsheet.WorkbookPart.AddNewPart(Of WorkbookStylesPart)("rIdStyles")
        Dim stylesheet As Stylesheet = GenerateStylesheet()
        workbookStylesPart.Stylesheet = stylesheet

        ' Sheet ids start at 1 and rise by one per table, in the order of ds.Tables.
        Dim sheetId As UInteger = 1

        ' Iterate through each DataTable in the given DataSet
        Dim sheets = spreadsheet.WorkbookPart.Workbook.AppendChild(Of Sheets)(New Sheets())

        For Each dt As DataTable In ds.Tables
            ' The table name becomes the sheet name unchanged, so each table needs a distinct name
            ' that Excel accepts as a sheet name.
            Dim sheetName As String = dt.TableName

            ' Add a WorksheetPart to the WorkbookPart.
            Dim newWorksheetPart = spreadsheet.WorkbookPart.AddNewPart(Of WorksheetPart)()

            Dim newSheet As New Sheet()
            ' The relationship id ties this Sheet entry to the worksheet part created just above.
            newSheet.Id = spreadsheet.WorkbookPart.GetIdOfPart(newWorksheetPart)
            newSheet.SheetId = sheetId
            newSheet.Name = sheetName
            Dim sheet As Sheet = newSheet
            sheets.Append(sheet)

            ' initialize the worksheet
            Dim writer = OpenXmlWriter.Create(newWorksheetPart, Encoding.ASCII)

            writer.WriteStartElement(New Worksheet())

            WriteDataTableToExcelWorksheet(dt, writer)

            writer.WriteEndElement()
            ' Each worksheet writer is closed before the next part is started and before the
            ' workbook is saved.
            writer.Close()

            sheetId += 1UI
        Next

        spreadsheet.WorkbookPart.Workbook.Save()

    End Sub

    ''' <summary>
    ''' Writes the data table to excel worksheet.
    ''' </summary>
    ''' <param name="dt">The dt.</param>
    ''' <param name="writer">The writer.</param>
    Private Shared Sub WriteDataTableToExcelWorksheet(dt As DataTable, writer As OpenXmlWriter)

        Dim colCount As Int32 = dt.Columns.Count

        ' Step 1:  Iterate over the Columns of the DataTable to find the TypeCode of each DataColumn.
        ' This is needed to set the "t" Attribute of the Excel "c" (Cell) Elements accordingly
        ' This is a Key step to preserve DataTypes.  Excel uses the
        ' Cell DataType when interpreting what is stored in the Cell
        ' Example:  1 is interpreted differently if DataType is "b" than "n"
        Dim numVals(colCount) As [Boolean]
        Dim decimalVals(colCount) As [Boolean]
        Dim dtVals(colCount) As [Boolean]
        Dim boolVals(colCount) As [Boolean]
        Dim colStringName(colCount) As String

        ' VB array bounds are upper indexes, so these arrays hold colCount + 1 entries; this loop
        ' fills every name slot, including the extra one.
        For outer As Integer = 0 To colCount
            colStringName(outer) = GetExcelColumnName(outer)
        Next

        For colInx As Integer = 0 To colCount - 1
            Dim dcol As System.Data.DataColumn = dt.Columns(colInx)
            numVals(colInx) = False
            decimalVals(colInx) = False
            dtVals(colInx) = False
            boolVals(colInx) = False

            ' Nullable(Of T) is unwrapped so such a column is classified by T rather than falling
            ' through to text.
            Dim t = If(dcol.DataType.IsGenericType AndAlso dcol.DataType.GetGenericTypeDefinition() = GetType(Nullable(Of )), Nullable.GetUnderlyingType(dcol.DataType), dcol.DataType)
            ' Each column sets at most one flag; Char, String, Guid and all other types stay
            ' unflagged and are written as text.
            Select Case System.Type.GetTypeCode(t)
                Case TypeCode.DateTime
                    dtVals(colInx) = True
                Case TypeCode.Double, TypeCode.[Single], TypeCode.Decimal
                    decimalVals(colInx) = True
                Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    numVals(colInx) = True
                Case TypeCode.[Boolean]
                    boolVals(colInx) = True
                Case Else
            End Select
        Next

        ' Step 2:  Set the Column width and tell Excel about it
        Dim cs = New Columns()
        ' The flags are mutually exclusive, so at most one width override applies; unflagged text
        ' columns keep 40.
        For j As Integer = 0 To dt.Columns.Count - 1
            Dim colWidth As Integer = 40
            If numVals(j) Then
                colWidth = 10
            End If
            If decimalVals(j) Then
                colWidth = 18
            End If
            If dtVals(j) Then
                colWidth = 25
            End If
            If boolVals(j) Then
                colWidth = 8
            End If

            Dim col = CustomColumnWidth(CUInt(j), colWidth)
            cs.Append(col)
        Next

        ' The cols element must precede sheetData in a worksheet, so the widths are written before
        ' SheetData is opened.
        writer.WriteElement(cs)

        ' Open the SheetData ELEMENT
        writer.WriteStartElement(New SheetData())

        ' Step 3:  Write out the Header Row
        Dim rowIndex As UInteger = 1
        Dim hr = New Row()
        hr.RowIndex = rowIndex

        ' The header is row 1, so the first data row gets index 2 and each cell reference pairs a
        ' column letter with that number.
        writer.WriteStartElement(New Row With {
              .RowIndex = rowIndex})
        For Each col As System.Data.DataColumn In dt.Columns
            AppendHeaderTextCell(colStringName(col.Ordinal) & "1", col.ColumnName, writer)
        Next

        writer.WriteEndElement()
        ' End of Header ROW

        ' Step 4: Write out each of the data rows
        Dim cellNumber As Double = 0
        For Each dr As DataRow In dt.Rows
            rowIndex += 1UI
            ' for each ROW
            Dim tempRow = New Row()
            tempRow.RowIndex = rowIndex

            writer.WriteStartElement(New Row With {
                .RowIndex = rowIndex})

            For colInx As Integer = 0 To dt.Columns.Count - 1
                Dim cellValue = dr(colInx)
                ' Nothing and DBNull become a text cell with no value, whatever the column type.
                If cellValue Is Nothing OrElse IsDBNull(cellValue) Then
                    AppendTextCell(colStringName(colInx) & rowIndex.ToString(), Nothing, writer)
                Else
                    ' Each typed branch ends with Continue For, so only unflagged columns reach
                    ' the text fallback below.
                    If boolVals(colInx) Then
                        AppendBooleanCell(colStringName(colInx) & rowIndex.ToString(), If(cellValue Is Nothing, False, CBool(cellValue)), writer)
                        Continue For
                    End If

                    If dtVals(colInx) Then
                        AppendDateTimeCell(colStringName(colInx) & rowIndex.ToString(), If(cellValue Is Nothing, Date.MinValue, CDate(cellValue)), writer)
                        Continue For
                    End If

                    If numVals(colInx) Then
                        AppendIntegerCell(colStringName(colInx) & rowIndex.ToString(), If(cellValue Is Nothing, 0L, CLng(cellValue)), writer)
                        Continue For
                    End If

                    If decimalVals(colInx) Then
                        AppendDecimalCell(colStringName(colInx) & rowIndex.ToString(), If(cellValue Is Nothing, 0.0, CDbl(cellValue)), writer)
                        Continue For
                    End If
                    ' Unflagged values go out through ToString, so their text follows the current
                    ' culture.
                    AppendTextCell(colStringName(colInx) & rowIndex.ToString(), If(cellValue IsNot Nothing, cellValue.ToString(), Nothing), writer)
                End If
            Next

            writer.WriteEndElement()
            'End of Data ROW
        Next
        ' This closes SheetData only; the caller closes the Worksheet element.
        writer.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Customs the width of the column.
    ''' </summary>
    ''' <param name="columnIndex">Index of the column.</param>
    ''' <param name="columnWidth">Width of the column.</param>
    ''' <returns>Column.</returns>
    Private Shared Function CustomColumnWidth(columnIndex As UInteger, columnWidth As Double) As Column
        ' Open XML column indexes are 1-based; index 0 becomes Min = Max = 1, a range covering
        ' that single column.
        Return New Column() With {
            .Min = columnIndex + 1UI,
            .Max = columnIndex + 1UI,
            .Width = columnWidth,
            .CustomWidth = True
        }

    End Function


    ''' <summary>
    ''' Appends the header text cell.
    ''' </summary>
    ''' <param name="cellReference">The cell reference.</param>
    ''' <param name="cellStringValue">The cell string value.</param>
    ''' <param name="writer">The writer.</param>
    Public Shared Sub AppendHeaderTextCell(cellReference As String, cellStringValue As String, writer As OpenXmlWriter)
        ' No StyleIndex is set, so header cells use the stylesheet's first format.
        Dim cell = New Cell With {
              .CellReference = cellReference,
              .DataType = CellValues.[String]
            }

        Dim cellValue = New CellValue() With {
            .Text = cellStringValue
        }

        cell.CellValue = cellValue

        writer.WriteElement(cell)

    End Sub

    ''' <summary>
    ''' Appends the text cell.
    ''' </summary>
    ''' <param name="cellReference">The cell reference.</param>
    ''' <param name="cellStringValue">The cell string value.</param>
    ''' <param name="writer">The writer.</param>
    Public Shared Sub AppendTextCell(cellReference As String, cellStringValue As String, writer As OpenXmlWriter)
        ' Add a new Excel Cell to our Row
        Dim cell = New Cell With {
              .CellReference = cellReference,
              .DataType = CellValues.[String]
            }

        Dim cellValue = New CellValue() With {
            .Text = cellStringValue
        }

        cell.CellValue = cellValue

        writer.WriteElement(cell)

    End Sub

    ''' <summary>
    ''' Appends the boolean cell.
    ''' </summary>
    ''' <param name="cellReference">The cell reference.</param>
    ''' <param name="cellVal">The cell value.</param>
    ''' <param name="writer">The writer.</param>
    Public Shared Sub AppendBooleanCell(cellReference As String, cellVal As System.Nullable(Of [Boolean]), writer As OpenXmlWriter)
        Dim cell = New Cell With {
              .CellReference = cellReference,
              .DataType = CellValues.[Boolean]
            }

        ' Nullable(Of Boolean).ToString gives "True" or "False", which is lowercased here; Nothing
        ' leaves the value empty.
        Dim cellValue = New CellValue() With {
            .Text = If(cellVal.HasValue, cellVal.ToString().ToLower(), Nothing)
        }

        cell.Append(cellValue)
        writer.WriteElement(cell)

    End Sub

    ''' <summary>
    ''' Appends the date time cell.
    ''' </summary>
    ''' <param name="cellReference">The cell reference.</param>
    ''' <param name="cellV">The cell v.</param>
    ''' <param name="writer">The writer.</param>
    Public Shared Sub AppendDateTimeCell(cellReference As String, cellV As System.Nullable(Of DateTime), writer As OpenXmlWriter)
        ' Dates are stored as numbers, and only the StyleIndex makes Excel display them as dates
        ' or times.
        Dim cell = New Cell With {
              .CellReference = cellReference,
              .DataType = CellValues.Number
            }

        Dim val As String = Nothing
        If cellV.HasValue Then
            Dim cellVal As DateTime = cellV.Value
            ' The OLE Automation serial counts whole days, with the time of day as the fraction,
            ' so noon adds 0.5; invariant culture keeps "." as the decimal point.
            val = cellVal.ToOADate().ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' 1 January of 1900, 1970 or year 1 is taken as a time-only value: style 1 without
            ' milliseconds, style 2 with them.
            If cellVal.Day = 1 AndAlso cellVal.Month = 1 AndAlso (cellVal.Year = 1900 OrElse cellVal.Year = 1970 OrElse cellVal.Year = 1) Then
                'this is a time
                cell.StyleIndex = CUInt(If(cellVal.Millisecond = 0, 1, 2))
            Else
                ' Exactly midnight is taken as a date only (style 3); any other time gets style 4,
                ' or 5 when milliseconds are present.
                If cellVal.TimeOfDay.Ticks = 0 Then
                    'this is a date
                    cell.StyleIndex = 3UI
                Else
                    cell.StyleIndex = CUInt(If(cellVal.Millisecond = 0, 4, 5))
                End If
            End If
        End If
        Dim cellValue = New CellValue() With {
            .Text = val
        }

        cell.CellValue = cellValue
        writer.WriteElement(cell)
    End Sub

    ''' <summary>
    ''' Appends the integer cell.
    ''' </summary>
    ''' <param name="cellReference">The cell reference.</param>
    ''' <param name="cellVal">The cell value.</param>
    ''' <param name="writer">The writer.</param>
    Public Shared Sub AppendIntegerCell(cellReference As String, cellVal As System.Nullable(Of Int64), writer As OpenXmlWriter)
        ' Integer cells always use style 6 and decimal cells style 7, both in the stylesheet made
        ' by GenerateStylesheet.
        Dim cell = New Cell With {
              .CellReference = cellReference,
              .DataType = CellValues.Number,
              .StyleIndex = CUInt(6)
            }

        Dim cellValue = New CellValue() With {
             .Text = If(cellVal.HasValue, cellVal.ToString(), Nothing)
         }

        cell.CellValue = cellValue
        writer.WriteElement(cell)
    End Sub

    ''' <summary>
    ''' Appends the decimal cell.
    ''' </summary>
    ''' <param name="cellReference">The cell reference.</param>
    ''' <param name="cellVal">The cell value.</param>
    ''' <param name="writer">The writer.</param>
    Public Shared Sub AppendDecimalCell(cellReference As String, cellVal As System.Nullable(Of [Double]), writer As OpenXmlWriter)
        Dim cell = New Cell With {
              .CellReference = cellReference,
              .DataType = CellValues.Number,
              .StyleIndex = CUInt(7)
            }

        Dim cellValue = New CellValue() With {
            .Text = If(cellVal.HasValue, cellVal.Value.ToString(System.Globalization.CultureInfo.InvariantCulture), Nothing)
        }

        cell.CellValue = cellValue
        writer.WriteElement(cell)
    End Sub

    ''' <summary>
    ''' Gets the name of the excel column.
    ''' </summary>
    ''' <param name="columnIndex">Index of the column.</param>
    ''' <returns>System.String.</returns>
    Public Shared Function GetExcelColumnName(columnIndex As Integer) As String
        '
        ' Convert 0 to A, 1 to B, 2 to C...
        '
        If columnIndex < 26 Then
            ' Chr(65) is "A", so index 0 maps to "A" and 25 to "Z".
            Return Chr(65 + columnIndex)
        End If
        '
        ' Convert 26 to AA, 27 to AB, 28 to AC...
        '
        Dim firstChar = Chr(65 + columnIndex \ 26 - 1)
        ' Only two letters are produced, so names match Excel for indexes 0 through 701; e.g. 27
        ' gives 27 \ 26 = 1, "A", and 27 Mod 26 = 1, "B", making "AB", and 701 gives "ZZ".
        Dim secondChar = Chr(65 + columnIndex Mod 26)
        Return firstChar & secondChar
    End Function
End Class
