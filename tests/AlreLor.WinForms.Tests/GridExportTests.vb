Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports AlreLor.WinForms

Public Class GridExportTests
    Public Sub New()
        EnsureServices()
    End Sub

    Private Shared Function Sample() As DataSet
        Dim ds As New DataSet()
        Dim t = ds.Tables.Add("Hits")
        t.Columns.Add("Host", GetType(String))
        t.Columns.Add("Count", GetType(Integer))
        t.Rows.Add("alpha", 3)
        t.Rows.Add("beta", 5)
        Return ds
    End Function

    <Fact>
    Public Sub GridShowsTheTableAndExportsItToXlsxAndCsv()
        Dim grid As New ucDatasetGridView()
        OnShownForm(grid, Sub()
                              grid.DataSource = Sample()
                              Assert.Equal(2, grid.ActiveGridControl.GridControl.Rows.Count)

                              Dim xlsx = TempFile(".xlsx")
                              grid.Save(xlsx, False)
                              Using doc = SpreadsheetDocument.Open(xlsx, False)
                                  Dim texts = doc.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of Cell)().Select(Function(c) If(c.InlineString?.InnerText, c.CellValue?.Text)).ToList()
                                  Assert.Equal({"Host", "Count", "alpha", "3", "beta", "5"}, texts)
                              End Using

                              Dim csv = TempFile(".csv")
                              grid.Save(csv, False)
                              Assert.Equal({"Host,Count", "alpha,3", "beta,5"}, File.ReadAllLines(csv))
                          End Sub)
    End Sub

    <Fact>
    Public Sub XlsxExportWritesDecimalsWithAPointUnderACommaCulture()
        Dim ds As New DataSet()
        ds.Tables.Add("Load").Columns.Add("Ratio", GetType(Double))
        ds.Tables(0).Rows.Add(0.25)
        Dim grid As New ucDatasetGridView()
        OnShownForm(grid, Sub()
                              grid.DataSource = ds
                              Dim xlsx = TempFile(".xlsx")
                              Dim culture = Threading.Thread.CurrentThread.CurrentCulture
                              Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                              Try
                                  grid.Save(xlsx, False)
                              Finally
                                  Threading.Thread.CurrentThread.CurrentCulture = culture
                              End Try
                              Using doc = SpreadsheetDocument.Open(xlsx, False)
                                  Assert.Contains("0.25", doc.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of Cell)().Select(Function(c) c.CellValue?.Text))
                              End Using
                          End Sub)
    End Sub

    <Fact>
    Public Sub SavingBeforeAnyDataIsLoadedWritesNothing()
        Dim grid As New ucDatasetGridView()
        OnShownForm(grid, Sub()
                              Dim xlsx = TempFile(".xlsx")
                              grid.Save(xlsx, False)
                              Assert.False(File.Exists(xlsx))
                          End Sub)
    End Sub
End Class
