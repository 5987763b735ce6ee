/*
 * Adjusts the outline levels of rows or columns in a cell range, then recomputes the sheet's
 * highest row or column outline level. ApplyChanges picks rows or columns. Each Process method
 * changes only existing entries whose level is above zero, using the subclass's
 * ProcessOutlineLevel, then rescans all existing entries to find the sheet-wide maximum.
 * ExecuteCore only redraws the control inside a workbook UI update bracket.
 */
#region Using Directives

using System;
using DevExpress.Utils.Commands;
using DevExpress.XtraSpreadsheet.Model;

#endregion

namespace DevExpress.XtraSpreadsheet.Commands {
	#region GroupCommandBase (abstract class)
	public abstract class GroupCommandBase : SpreadsheetMenuItemSimpleCommand {
		protected GroupCommandBase(ISpreadsheetControl control)
			: base(control) {
		}
		protected internal override void ExecuteCore() {
			// The finally block makes sure EndUpdateFromUI pairs with BeginUpdateFromUI even if
			// Redraw throws.
			ActiveSheet.Workbook.BeginUpdateFromUI();
			try {
				Control.InnerControl.Owner.Redraw();
			} finally {
				ActiveSheet.Workbook.EndUpdateFromUI();
			}
		}
		protected override void UpdateUIStateCore(ICommandUIState state) {
		}
		public virtual void ApplyChanges(bool rows, CellRange range) {
			if (rows)
				ProcessRows(range.TopRowIndex, range.BottomRowIndex);
			else 
				ProcessColumns(range.LeftColumnIndex, range.RightColumnIndex);
		}
		protected void ProcessColumns(int startColumn, int endColumn) {
			for (int i = startColumn; i <= endColumn; i++) {
				Column column = ActiveSheet.Columns.TryGetColumn(i);
				// Missing columns and level-zero columns are skipped, so ProcessOutlineLevel never
				// receives zero.
				if (column != null && column.OutlineLevel > 0)
					column.OutlineLevel = ProcessOutlineLevel(column.OutlineLevel);
			}
			UpdateSheetOutlineLevelCol();
		}
		protected void ProcessRows(int startRow, int endRow) {
			for (int i = startRow; i <= endRow; i++) {
				Row row = ActiveSheet.Rows.TryGetRow(i);
				if (row != null && row.OutlineLevel > 0)
					row.OutlineLevel = ProcessOutlineLevel(row.OutlineLevel);
			}
			UpdateSheetOutlineLevelRow();
		}
		private void UpdateSheetOutlineLevelCol() {
			int result = 0;
			// Scans every existing column, not only the processed range; with none, the sheet
			// level becomes zero.
			foreach (Column column in ActiveSheet.Columns.GetExistingColumns()) {
				result = Math.Max(column.OutlineLevel, result);
			}
			ActiveSheet.Properties.FormatProperties.OutlineLevelCol = result;
		}
		void UpdateSheetOutlineLevelRow() {
			int result = 0;
			foreach (Row row in ((IRowCollectionGeneric<Row>)ActiveSheet.Rows).GetExistingRows()) {
				result = Math.Max(row.OutlineLevel, result);
			}
			ActiveSheet.Properties.FormatProperties.OutlineLevelRow = result;
		}
		protected abstract int ProcessOutlineLevel(int outlineLevel);
	}
	#endregion
}
