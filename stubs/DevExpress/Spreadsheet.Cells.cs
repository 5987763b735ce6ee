// Stand-in for DevExpress.Spreadsheet cell access: only the members 002_EvveTiaClasses uses. The
// stand-in workbook reads no file, so a worksheet's used range is empty.
using System;
using System.Collections.Generic;

namespace DevExpress.Spreadsheet
{
    public partial class CellValue
    {
        public DateTime DateTimeValue { get; set; }
        public string TextValue { get; set; } = string.Empty;
        public double NumericValue { get; set; }
    }

    public partial class Cell
    {
        public CellValue Value { get; set; } = new CellValue();
    }

    public partial class Range
    {
        private readonly Dictionary<(int, int), Cell> celulas = new Dictionary<(int, int), Cell>();
        public int RowCount { get; set; }
        public int ColumnCount { get; set; }
        public Cell this[int row, int column]
        {
            get
            {
                if (!celulas.TryGetValue((row, column), out var c)) celulas[(row, column)] = c = new Cell();
                return c;
            }
        }
    }

    public partial class Worksheet
    {
        public Range GetUsedRange() => new Range();
    }
}
