// Stand-in for the document writers behind DevExpress.XtraPrinting's HTML and xlsx exports: a printed document's
// texts and grid tables are written as an HTML page, or as one worksheet of an xlsx workbook (through the OpenXml SDK).
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using Sheets = DocumentFormat.OpenXml.Spreadsheet;

namespace DevExpress.XtraPrinting
{
    internal static class DocumentExport
    {
        /// <summary>Each text as a paragraph, each table with its first row as the header.</summary>
        public static void WriteHtml(string path, IEnumerable<(bool Table, List<string[]> Rows)> content)
        {
            var sb = new StringBuilder("<!DOCTYPE html>\n<html><head><meta charset=\"utf-8\"></head><body>\n");
            foreach (var (table, rows) in content)
            {
                if (!table) { sb.Append("<p>").Append(WebUtility.HtmlEncode(rows[0][0])).Append("</p>\n"); continue; }
                sb.Append("<table border=\"1\">\n");
                for (int i = 0; i < rows.Count; i++)
                {
                    var tag = i == 0 ? "th" : "td";
                    sb.Append("<tr>");
                    foreach (var cell in rows[i]) sb.Append('<').Append(tag).Append('>').Append(WebUtility.HtmlEncode(cell)).Append("</").Append(tag).Append('>');
                    sb.Append("</tr>\n");
                }
                sb.Append("</table>\n");
            }
            File.WriteAllText(path, sb.Append("</body></html>\n").ToString(), new UTF8Encoding(false));
        }

        /// <summary>One worksheet: the texts and tables one below the other, a blank row between them; cells are text.</summary>
        public static void WriteXlsx(string path, IEnumerable<(bool Table, List<string[]> Rows)> content)
        {
            var data = new Sheets.SheetData();
            foreach (var (table, rows) in content)
            {
                if (data.HasChildren) data.AppendChild(new Sheets.Row());
                foreach (var cells in rows)
                {
                    var row = data.AppendChild(new Sheets.Row());
                    foreach (var cell in cells) row.AppendChild(new Sheets.Cell { DataType = Sheets.CellValues.InlineString, InlineString = new Sheets.InlineString(new Sheets.Text(cell ?? "")) });
                }
            }
            using (var document = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook))
            {
                var workbook = document.AddWorkbookPart();
                var sheet = workbook.AddNewPart<WorksheetPart>();
                sheet.Worksheet = new Sheets.Worksheet(data);
                workbook.Workbook = new Sheets.Workbook(new Sheets.Sheets(new Sheets.Sheet { Name = "Sheet1", SheetId = 1, Id = workbook.GetIdOfPart(sheet) }));
            }
        }
    }
}
