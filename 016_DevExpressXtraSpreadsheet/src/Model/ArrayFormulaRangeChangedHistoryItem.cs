/*
 * Records an undoable resize or move of an array formula's range on one cell, keeping its
 * expression. Redo saves the current range as oldRange and switches to newRange. Undo switches
 * back by passing oldRange as the target and newRange as the current range. Each step is wrapped
 * in calculation-chain before/after notifications for the cell, and Read restores only oldRange.
 */
namespace DevExpress.XtraSpreadsheet.Model {
	using System;
	using DevExpress.XtraSpreadsheet.Model.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Export;
	using DevExpress.Office.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Import;
	public class ArrayFormulaRangeChangedHistoryItem : SpreadsheetHistoryItem {
		readonly ICell cell;
		readonly int formulaIndex;
		readonly CellRange newRange;
		CellRange oldRange;
		public ArrayFormulaRangeChangedHistoryItem(ICell cell, int formulaIndex, CellRange newRange)
			: base(cell.Worksheet) {
			this.cell = cell;
			this.formulaIndex = formulaIndex;
			this.newRange = newRange;
		}
		protected override void RedoCore() {
			ArrayFormula arrayFormula = (ArrayFormula)cell.Formula;
			// Must run before ChangeRangeCore, which replaces the Range being read here.
			oldRange = arrayFormula.Range;
			Workbook.CalculationChain.OnBeforeCellFormulaChanged(cell);
			arrayFormula.ChangeRangeCore(formulaIndex, newRange, oldRange);
			Workbook.CalculationChain.OnAfterCellFormulaChanged(cell);				
		}
		protected override void UndoCore() {
			Workbook.CalculationChain.OnBeforeCellFormulaChanged(cell);
			(cell.Formula as ArrayFormula).ChangeRangeCore(formulaIndex, oldRange, newRange);
			Workbook.CalculationChain.OnAfterCellFormulaChanged(cell);
		}
		public override object GetTargetObject() {
			return cell;
		}
		public override void Write(DevExpress.Office.History.IHistoryWriter writer) {
			base.Write(writer);
			writer.Write(formulaIndex);
			writer.Write(newRange);
			// oldRange is written last, after the fields set at construction.
			writer.Write(oldRange);
		}
		public override void Read(IHistoryReader reader) {
			base.Read(reader);
			oldRange = reader.ReadCellRange(cell.DocumentModel);
		}
	}
}
