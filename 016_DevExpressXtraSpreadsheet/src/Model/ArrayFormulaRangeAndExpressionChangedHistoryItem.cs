/*
 * Records an undoable change of both the range and the expression of an array formula held by one
 * cell. Redo captures the formula's current range as oldRange, then moves the formula to newRange
 * with newFormula. Undo moves it back to oldRange with oldFormula. Both wrap the change in
 * calculation-chain before/after notifications for the cell. Write serialises all fields after the
 * base data, while Read restores only oldRange.
 */
namespace DevExpress.XtraSpreadsheet.Model {
	using System;
	using DevExpress.XtraSpreadsheet.Model.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Export;
	using DevExpress.Office.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Import;
	public class ArrayFormulaRangeAndExpressionChangedHistoryItem : SpreadsheetHistoryItem {
		readonly ICell cell;
		readonly int formulaIndex;
		readonly byte[] newFormula;
		readonly byte[] oldFormula;
		readonly CellRange newRange;
		/// <summary>
		/// Left non-readonly because it is only known once RedoCore or Read sets it, so Undo needs
		/// one of them to run first.
		/// </summary>
		CellRange oldRange;
		public ArrayFormulaRangeAndExpressionChangedHistoryItem(ICell cell, int formulaIndex, CellRange newRange, byte[] oldFormula, byte[] newFormula) 
			: base(cell.Worksheet) {
			this.cell = cell;
			this.formulaIndex = formulaIndex;
			this.newRange = newRange;
			this.oldFormula = oldFormula;
			this.newFormula = newFormula;
		}
		protected override void RedoCore() {
			// The cast throws if the cell's formula is no longer an ArrayFormula.
			ArrayFormula arrayFormula = (ArrayFormula)cell.Formula;
			// Captured before the change, because afterwards the formula's Range is newRange.
			oldRange = arrayFormula.Range;
			Workbook.CalculationChain.OnBeforeCellFormulaChanged(cell);
			arrayFormula.ChangeRangeAndExpressionCore(formulaIndex, newRange, oldRange, newFormula);
			Workbook.CalculationChain.OnAfterCellFormulaChanged(cell);
		}
		protected override void UndoCore() {
			ArrayFormula arrayFormula = (ArrayFormula)cell.Formula;
			Workbook.CalculationChain.OnBeforeCellFormulaChanged(cell);
			// Undo passes oldRange as the target and newRange as the current range, because after
			// Redo the formula occupies newRange.
			arrayFormula.ChangeRangeAndExpressionCore(formulaIndex, oldRange, newRange, oldFormula);
			Workbook.CalculationChain.OnAfterCellFormulaChanged(cell);
		}
		public override object GetTargetObject() {
			return cell;
		}
		public override void Write(IHistoryWriter writer) {
			base.Write(writer);
			writer.Write(formulaIndex);
			writer.Write(newRange);
			writer.Write(newFormula);
			writer.Write(oldFormula);
			writer.Write(oldRange);
		}
		public override void Read(IHistoryReader reader) {
			base.Read(reader);
			// Reads only oldRange here; the other fields keep the values passed to the
			// constructor.
			oldRange = reader.ReadCellRange(cell.DocumentModel);
		}
	}
}
