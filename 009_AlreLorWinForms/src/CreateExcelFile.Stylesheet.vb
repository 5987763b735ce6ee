Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class CreateExcelFile
    ''' <summary>
    ''' The cell formats the Append*Cell methods index: 0 general, 1 time, 2 time with milliseconds,
    ''' 3 date, 4 date-time, 5 date-time with milliseconds, 6 integer, 7 decimal.
    ''' </summary>
    Private Shared Function GenerateStylesheet() As Stylesheet
        ' Custom formats use IDs from 164 on, because lower IDs are reserved for built-in formats.
        Dim numberFormats As New NumberingFormats(
            New NumberingFormat With {.NumberFormatId = 164UI, .FormatCode = "hh:mm:ss"},
            New NumberingFormat With {.NumberFormatId = 165UI, .FormatCode = "hh:mm:ss.000"},
            New NumberingFormat With {.NumberFormatId = 166UI, .FormatCode = "yyyy-mm-dd"},
            New NumberingFormat With {.NumberFormatId = 167UI, .FormatCode = "yyyy-mm-dd hh:mm:ss"},
            New NumberingFormat With {.NumberFormatId = 168UI, .FormatCode = "yyyy-mm-dd hh:mm:ss.000"})
        Dim formats As New CellFormats()
        ' The order here fixes the style index the Append*Cell methods use. IDs 1 and 4 are
        ' built-in and need no entry above, and only ID 0 leaves ApplyNumberFormat off.
        For Each id In {0UI, 164UI, 165UI, 166UI, 167UI, 168UI, 1UI, 4UI}
            formats.Append(New CellFormat With {.NumberFormatId = id, .ApplyNumberFormat = id <> 0UI})
        Next
        Return New Stylesheet(numberFormats,
                              New Fonts(New Font()),
                              New Fills(New Fill(New PatternFill With {.PatternType = PatternValues.None}), New Fill(New PatternFill With {.PatternType = PatternValues.Gray125})),
                              New Borders(New Border()),
                              New CellStyleFormats(New CellFormat()),
                              formats)
    End Function
End Class
