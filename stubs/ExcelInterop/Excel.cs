// Stands in for Microsoft.Office.Interop.Excel (the Excel COM interop). There is no Excel here: the
// objects keep the values written to them in memory, and SaveAs writes the cells as tab-separated text.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlHAlign { xlHAlignCenter = -4108, xlHAlignLeft = -4131, xlHAlignRight = -4152 }
    public enum XlSaveAsAccessMode { xlNoChange = 1, xlShared = 2, xlExclusive = 3 }
    public static class Constants { public const int xlCenter = -4108; }

    public class Font
    {
        public bool Bold { get; set; }
        public double Size { get; set; }
    }

    public class Range
    {
        internal readonly Worksheet Sheet;
        internal readonly string Address;
        internal Range(Worksheet sheet, string address) { Sheet = sheet; Address = address; }
        public object Value { get; set; }
        public object NumberFormat { get; set; }
        public object HorizontalAlignment { get; set; }
        public Font Font { get; } = new Font();
        public Range EntireColumn => this;
        public dynamic this[object a, object b = null]
        {
            get => Sheet.Celula(a, b);
            set => Sheet.Celula(a, b).Value = value is Range r ? r.Value : value;
        }
        public void set_Value(object rangeValueDataType, object value) => Value = value;
        public object Select() => true;
        /// <summary>
        /// Merge and AutoFit change nothing here, unlike Excel.
        /// </summary>
        public void Merge(object across = null) { }
        public object AutoFit() => true;
    }

    public class Worksheet
    {
        private readonly Dictionary<string, Range> celulas = new Dictionary<string, Range>();
        public Worksheet() { Cells = new Range(this, ""); Columns = new Range(this, ""); }
        public string Name { get; set; }
        public Range Cells { get; }
        public Range Columns { get; }
        internal Range Celula(object a, object b)
        {
            string chave = b == null || b == Type.Missing ? Convert.ToString(a) : a + "," + b;
            if (!celulas.TryGetValue(chave, out var r)) celulas[chave] = r = new Range(this, chave);
            return r;
        }
        internal IEnumerable<Range> Preenchidas => celulas.Values.Where(c => c.Value != null && c.Address.Contains(","));
    }

    public class Sheets : List<Worksheet>
    {
        /// <summary>
        /// Only numeric indexes work here. A sheet name, which Excel accepts, fails in
        /// Convert.ToInt32.
        /// </summary>
        public new dynamic this[object index] => base[Convert.ToInt32(index) - 1];
    }

    public class Workbook
    {
        public Workbook() { Worksheets.Add(new Worksheet()); }
        public Sheets Worksheets { get; } = new Sheets();
        public bool Saved { get; set; }
        public void Close(object saveChanges = null, object fileName = null, object routeWorkbook = null) { }
        public void SaveAs(object fileName, object fileFormat = null, object password = null, object writeResPassword = null,
            object readOnlyRecommended = null, object createBackup = null, XlSaveAsAccessMode accessMode = XlSaveAsAccessMode.xlNoChange,
            object conflictResolution = null, object addToMru = null, object textCodepage = null, object textVisualLayout = null, object local = null)
        {
            // Whatever fileFormat asks, only first-sheet cells set through Cells[row, col] are
            // written. Unset cells are skipped, so a gap shifts the row's later values left, where
            // Excel would keep the empty cell.
            var linhas = Worksheets[1].Preenchidas as IEnumerable<Range>;
            File.WriteAllLines(Convert.ToString(fileName), linhas
                .Select(c => new { c, p = c.Address.Split(',').Select(int.Parse).ToArray() })
                .GroupBy(x => x.p[0]).OrderBy(g => g.Key)
                .Select(g => string.Join("\t", g.OrderBy(x => x.p[1]).Select(x => Convert.ToString(x.c.Value)))));
            Saved = true;
        }
    }

    public class Workbooks : List<Workbook>
    {
        internal Application App;
        public Workbook Add(object template = null) { var wb = new Workbook(); base.Add(wb); App.ActiveWorkbook = wb; return wb; }

        /// <summary>Reads a tab- or semicolon-separated text file into the first sheet (no .xls reader here).</summary>
        public Workbook Open(string fileName, object updateLinks = null, object readOnly = null, object format = null, object password = null, object writeResPassword = null, object ignoreReadOnlyRecommended = null,
            object origin = null, object delimiter = null, object editable = null, object notify = null, object converter = null, object addToMru = null, object local = null, object corruptLoad = null)
        {
            var wb = Add();
            var lines = File.ReadAllLines(fileName);
            Worksheet ws = wb.Worksheets[1];
            for (int l = 0; l < lines.Length; l++)
            {
                var campos = lines[l].Split('\t', ';');
                for (int c = 0; c < campos.Length; c++) ws.Celula(l + 1, c + 1).Value = campos[c];
            }
            return wb;
        }
        public void Close() => Clear();
    }

    /// <summary>Excel.Application, also what CreateObject("Excel.Application") finds.</summary>
    [System.Runtime.InteropServices.ProgId("Excel.Application")]
    [System.Runtime.InteropServices.Guid("00024500-0000-0000-C000-000000000046")]
    public class Application : _Application { }

    public class _Application
    {
        public _Application() { Workbooks = new Workbooks { App = (Application)this }; }
        public Workbooks Workbooks { get; }
        public Workbook ActiveWorkbook { get; internal set; }
        public Application Application => (Application)this;
        public bool Visible { get; set; }
        public Range Columns => ActiveWorkbook.Worksheets[1].Columns;
        public Sheets Worksheets => ActiveWorkbook.Worksheets;
        /// <summary>
        /// A plain address such as "A1" gives a key without a comma. So, unlike in Excel, a value
        /// set here never reaches SaveAs or Cells[1, 1].
        /// </summary>
        public Range get_Range(object cell1, object cell2 = null) => ((Worksheet)ActiveWorkbook.Worksheets[1]).Celula(cell1 + ":" + cell2, null);
        public void Quit() { }
    }
}
