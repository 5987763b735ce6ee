' Maps an export file name to a DevExpress export options object by its lower-cased extension, so
' the caller gets settings for the matching format. Extensions are tested in a fixed chain, and
' any name that matches none, such as "notes.txt", "page.htm" or a name without an extension,
' falls through to tab-separated text. Titles come from the lower-cased name, so "Q1 Sales.XLSX"
' gets the title "q1 sales".
Imports System.IO
Imports DevExpress.Export
Imports DevExpress.XtraPrinting

''' <summary>
''' Printing options
''' </summary>
Public Class PrintingHelpers
    Public Shared Function GetPrintingOptions(fname As String) As DevExpress.XtraPrinting.ExportOptionsBase
        ' Lower-casing once makes every extension test below case-insensitive and also lower-cases
        ' the titles derived from the name.
        fname = fname.ToLower
        If fname.EndsWith(".xlsx") Then

            Dim xlsxOptions = New XlsxExportOptionsEx() With {
                .RawDataMode = True
            }
            With xlsxOptions.DocumentOptions
                .Title = System.IO.Path.GetFileNameWithoutExtension(fname)
                .Author = AppContext.ApplicationName & " - Sample Vendor Software (www.vendor.example)"
                .Application = GlobalProperties.AppContext.ApplicationNameAndVersion
            End With
            With xlsxOptions
                .ExportMode = XlsxExportMode.SingleFile
                ' Data-aware export writes the source data as a spreadsheet table, and the Value
                ' and AsValue modes store values and computed expression results rather than
                ' display text or formulas.
                .ExportType = DevExpress.Export.ExportType.DataAware
                .TextExportMode = DevExpress.XtraPrinting.TextExportMode.Value
                .UnboundExpressionExportMode = UnboundExpressionExportMode.AsValue
            End With
            Return xlsxOptions

        ElseIf fname.EndsWith(".xls") Then
            ' The .xls branch sets only document metadata and keeps the library's default export
            ' mode and type.
            Dim xlsOptions = New XlsExportOptionsEx() With {
                .RawDataMode = True
            }
            With xlsOptions.DocumentOptions
                .Title = System.IO.Path.GetFileNameWithoutExtension(fname)
                .Author = AppContext.ApplicationName & " - Sample Vendor Software (www.vendor.example)"
                .Application = GlobalProperties.AppContext.ApplicationNameAndVersion
            End With
            Return xlsOptions

        ElseIf fname.EndsWith(".rtf") Then
            Dim rtfOptions = New RtfExportOptions()
            Return rtfOptions

        ElseIf fname.EndsWith(".pdf") Then
            Dim pdfOptions = New PdfExportOptions()
            With pdfOptions
                .DocumentOptions.Title = System.IO.Path.GetFileNameWithoutExtension(fname)
                .DocumentOptions.Author = AppContext.ApplicationName & " - Sample Vendor Software (www.vendor.example)"
                .DocumentOptions.Application = GlobalProperties.AppContext.ApplicationNameAndVersion
                ' Images keep their original encoding instead of being recompressed as JPEG.
                .ConvertImagesToJpeg = False
            End With
            Return pdfOptions

        ElseIf fname.EndsWith(".csv") Then
            Dim csvOptions = New CsvExportOptionsEx()
            With csvOptions
                .Encoding = System.Text.Encoding.UTF8
                .Separator = ","
                .QuoteStringsWithSeparators = True
                .TextExportMode = TextExportMode.Value
                ' The output is comma-separated UTF-8 with a byte order mark, and values that
                ' contain a comma are quoted so they stay in one field.
                .WritePreamble = True
            End With
            Return csvOptions

        ElseIf fname.ToLower().EndsWith(".docx") Then
            Dim docxOptions = New DocxExportOptions()

            With docxOptions.DocumentOptions
                .Title = System.IO.Path.GetFileNameWithoutExtension(fname)
                .Author = AppContext.ApplicationName & " - Sample Vendor Software (www.vendor.example)"
                ' For DOCX the application name and version are stored in the Comments metadata.
                .Comments = GlobalProperties.AppContext.ApplicationNameAndVersion
            End With
            Return docxOptions

        ElseIf fname.EndsWith(".html") Then
            Dim htmlOptions = New HtmlExportOptions()
            With htmlOptions
                ' Single-file mode keeps the whole export in one HTML document.
                .ExportMode = HtmlExportMode.SingleFile
                .Title = System.IO.Path.GetFileNameWithoutExtension(fname)
            End With
            Return htmlOptions

        ElseIf fname.EndsWith(".mht") Then
            Dim mhtOptions = New MhtExportOptions()
            With mhtOptions
                .ExportMode = HtmlExportMode.SingleFile
                .Title = System.IO.Path.GetFileNameWithoutExtension(fname)
            End With
            Return mhtOptions

        Else
            ' This is the fallback for every unmatched extension: tab-separated UTF-8 text, with
            ' fields that contain a tab quoted.
            Dim txtOptions = New TextExportOptions()
            With txtOptions
                .Encoding = System.Text.Encoding.UTF8
                .Separator = vbTab
                .QuoteStringsWithSeparators = True
                .TextExportMode = TextExportMode.Value
            End With
            Return txtOptions
        End If
    End Function


End Class
