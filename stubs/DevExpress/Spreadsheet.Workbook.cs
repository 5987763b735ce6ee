// Stand-in for DevExpress.Spreadsheet (workbook API): the members 009 calls when it joins grid exports
// into one workbook. The workbook keeps its sheets' names; it reads and writes no cells or files.
using System;
using System.Collections.Generic;
using System.IO;

namespace DevExpress.Spreadsheet
{
    public enum DocumentFormat { Undefined, Xlsx, Xls, Csv, Text }
    public enum SpreadsheetVerticalAlignment { Top, Center, Bottom, Justify, Distributed }
    public enum BuiltInTableStyleId { TableStyleLight1 = 0, TableStyleMedium2 = 16 }

    public partial class CellRange
    {
        public int LeftColumnIndex { get; set; }
        public int RightColumnIndex { get; set; }
        public int TopRowIndex { get; set; }
        public int BottomRowIndex { get; set; }
    }
    public partial class Alignment { public bool WrapText { get; set; } public SpreadsheetVerticalAlignment Vertical { get; set; } }
    public partial class SpreadsheetFont { public double Size { get; set; } = 11; }
    public partial class Column { public Alignment Alignment { get; } = new Alignment(); public SpreadsheetFont Font { get; } = new SpreadsheetFont(); }
    public partial class ColumnCollection
    {
        readonly Dictionary<int, Column> columns = new Dictionary<int, Column>();
        public Column this[int index] { get { Column c; if (!columns.TryGetValue(index, out c)) columns[index] = c = new Column(); return c; } }
        public void AutoFit(int first, int last) { }
    }
    public partial class RowCollection { public void AutoFit(int first, int last) { } }
    public partial class TableStyle { }
    public partial class TableStyleCollection { public TableStyle this[BuiltInTableStyleId id] { get { return new TableStyle(); } } }
    public partial class Table { public bool ShowTotals { get; set; } public TableStyle Style { get; set; } }
    public partial class TableCollection { public Table Add(CellRange range, bool hasHeaders) { return new Table(); } }
    public partial class WorksheetHeaderFooterOptions { public bool DifferentFirst { get; set; } }

    public partial class Worksheet
    {
        public string Name { get; set; }
        public ColumnCollection Columns { get; } = new ColumnCollection();
        public RowCollection Rows { get; } = new RowCollection();
        public TableCollection Tables { get; } = new TableCollection();
        public WorksheetHeaderFooterOptions HeaderFooterOptions { get; } = new WorksheetHeaderFooterOptions();
        /// <summary>
        /// In this stub GetDataRange gives a range whose four indices are all zero, even when the
        /// sheet has data. DevExpress gives the range of cells that hold the sheet's data.
        /// </summary>
        public CellRange GetDataRange() { return new CellRange(); }
        public void CopyFrom(Worksheet source) { }
    }
    public partial class WorksheetCollection : List<Worksheet>
    {
        public Worksheet ActiveWorksheet { get; set; }
        public Worksheet Add(string name) { var w = new Worksheet { Name = name }; Add(w); return w; }
    }
    public partial class DocumentProperties
    {
        public string Author { get; set; } public string Application { get; set; } public string Company { get; set; } public string Subject { get; set; }
        public string Category { get; set; } public string Description { get; set; } public string Keywords { get; set; } public string Title { get; set; }
    }

    public partial class Workbook : IWorkbook, IDisposable
    {
        public Workbook() { Worksheets.Add("Sheet1"); }
        public WorksheetCollection Worksheets { get; } = new WorksheetCollection();
        public TableStyleCollection TableStyles { get; } = new TableStyleCollection();
        public DocumentProperties DocumentProperties { get; } = new DocumentProperties();
        /// <summary>
        /// Loading reads nothing in this stub, so the workbook keeps only the Sheet1 its
        /// constructor added. DevExpress loads the file's sheets and cells.
        /// </summary>
        public void LoadDocument(string path, DocumentFormat format) { }
        public void LoadDocument(Stream stream, DocumentFormat format) { }
        /// <summary>
        /// Saving writes no file in this stub. DevExpress writes the workbook in the given format.
        /// </summary>
        public void SaveDocument(string path, DocumentFormat format) { }
        public void Dispose() { }
    }
}
