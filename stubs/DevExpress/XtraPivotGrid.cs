// Stand-in for DevExpress.XtraPivotGrid (pivot grid): the members 009 uses. The pivot is not rebuilt: the
// control is a plain grid that shows its data source's rows; fields and options are kept as set.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraPivotGrid
{
    public enum PivotArea { RowArea, ColumnArea, FilterArea, DataArea }
    public enum PivotRowTotalsLocation { Near, Far, Tree }
    public enum PivotTotalsLocation { Near, Far }

    public partial class PivotGridFieldOptions { public bool ShowUnboundExpressionMenu { get; set; } }
    public partial class PivotGridField
    {
        public PivotGridField() { }
        public PivotGridField(string fieldName, PivotArea area) { FieldName = fieldName; Area = area; }
        public string FieldName { get; set; }
        public string Caption { get; set; }
        public PivotArea Area { get; set; }
        public bool Visible { get; set; }
        public DevExpress.Data.UnboundColumnType UnboundType { get; set; }
        public string UnboundExpression { get; set; }
        public PivotGridFieldOptions Options { get; } = new PivotGridFieldOptions();
    }
    public partial class PivotGridFieldCollection : List<PivotGridField>
    {
        public PivotGridField this[string fieldName] { get { return Find(f => f.FieldName == fieldName); } }
    }
    public partial class PivotGridOptionsView
    {
        public PivotRowTotalsLocation RowTotalsLocation { get; set; }
        public PivotTotalsLocation ColumnTotalsLocation { get; set; }
        public bool ShowColumnTotals { get; set; } = true;
        public bool ShowRowTotals { get; set; } = true;
        public bool ShowRowGrandTotals { get; set; } = true;
        public bool ShowColumnGrandTotals { get; set; } = true;
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;
    }
    public partial class PivotGridOptionsData { public bool CaseSensitive { get; set; } }
    public partial class PivotGridOptionsBehavior { public bool CopyToClipboardWithFieldValues { get; set; } }
    public partial class PivotGridCells
    {
        readonly DataGridView grid;
        internal PivotGridCells(DataGridView grid) { this.grid = grid; }
        public void CopySelectionToClipboard() { var d = grid.GetClipboardContent(); if (d != null) Clipboard.SetDataObject(d); }
    }

    public partial class PivotGridControl : DataGridView, ISupportInitialize
    {
        public PivotGridControl() { ReadOnly = true; AllowUserToAddRows = false; Cells = new PivotGridCells(this); }
        public void BeginInit() { }
        public void EndInit() { }
        public PivotGridFieldCollection Fields { get; } = new PivotGridFieldCollection();
        public PivotGridOptionsView OptionsView { get; } = new PivotGridOptionsView();
        public PivotGridOptionsData OptionsData { get; } = new PivotGridOptionsData();
        public PivotGridOptionsBehavior OptionsBehavior { get; } = new PivotGridOptionsBehavior();
        public PivotGridCells Cells { get; }
        public void RetrieveFields() { }
        public void ShowUnboundExpressionEditor(PivotGridField field) { }
        public void SaveLayoutToXml(string path) { }
        public void RestoreLayoutFromXml(string path) { }
        public void ExportToXlsx(string path) { }
    }
}
