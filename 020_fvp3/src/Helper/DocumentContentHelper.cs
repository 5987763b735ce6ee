using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ClosedXML.Excel;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace fvp3.Helper
{
    /// <summary>
    /// Reads and writes the text of word-processing files (OpenXml SDK) and the cells of
    /// spreadsheets (ClosedXML for xlsx/xlsm, comma-separated text for csv).
    /// </summary>
    public static class DocumentContentHelper
    {
        public static bool IsWordprocessingML(string path)
        {
            return new[] { ".docx", ".docm", ".dotx", ".dotm" }.Contains(Path.GetExtension(path).ToLowerInvariant());
        }

        /// <summary>One line per paragraph.</summary>
        public static string ReadDocxText(string path)
        {
            using (var doc = WordprocessingDocument.Open(path, false))
            {
                return string.Join("\n", doc.MainDocumentPart.Document.Body.Descendants<W.Paragraph>().Select(p => p.InnerText));
            }
        }

        /// <summary>A document with one paragraph per line of text.</summary>
        public static void WriteDocx(string path, string text)
        {
            using (var doc = WordprocessingDocument.Create(path, DocumentFormat.OpenXml.WordprocessingDocumentType.Document))
            {
                var body = new W.Body(text.Replace("\r\n", "\n").Split('\n').Select(l => new W.Paragraph(new W.Run(new W.Text(l) { Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve }))));
                doc.AddMainDocumentPart().Document = new W.Document(body);
            }
        }

        /// <summary>The used cells of the first sheet, row by row, as text.</summary>
        public static List<string[]> ReadRows(string path)
        {
            if (Path.GetExtension(path).Equals(".csv", StringComparison.OrdinalIgnoreCase))
            {
                return File.ReadAllLines(path).Select(l => l.Split(',')).ToList();
            }
            using (var wb = new XLWorkbook(path))
            {
                var used = wb.Worksheet(1).RangeUsed();
                if (used == null) return new List<string[]>();
                return used.Rows().Select(r => r.Cells().Select(c => c.GetFormattedString()).ToArray()).ToList();
            }
        }

        /// <summary>Writes csv text, or an xlsx workbook for any other extension.</summary>
        public static void WriteRows(string path, List<string[]> rows)
        {
            if (Path.GetExtension(path).Equals(".csv", StringComparison.OrdinalIgnoreCase))
            {
                File.WriteAllLines(path, rows.Select(r => string.Join(",", r)));
                return;
            }
            using (var wb = new XLWorkbook())
            {
                var ws = wb.AddWorksheet("Sheet1");
                for (int r = 0; r < rows.Count; r++)
                {
                    for (int c = 0; c < rows[r].Length; c++) ws.Cell(r + 1, c + 1).Value = rows[r][c];
                }
                wb.SaveAs(path);
            }
        }
    }
}
