/*
 * Records an undoable cell-range removal in the worksheet's merged-cell collection, along with
 * pairs of old and new values for merged ranges it changed. Redo replays the removal through a
 * remove tree modifier. Undo builds the opposite insert context and calls ModifyCollectionOnUndo,
 * which passes changedItems and, in this class, no removed ranges. Derived classes override that
 * hook to add their own data.
 */
namespace DevExpress.XtraSpreadsheet.Model.History {
	using System;
	using System.Collections.Generic;
	using DevExpress.Office.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Export;
	public class MergedCellCollectionRangeRemovedHistoryItem : SpreadsheetHistoryItem {
		readonly CellRange range;
		readonly RemoveCellMode mode;
		/// <summary>
		/// Each pair holds a changed merged range's OldValue and NewValue, and both are written by
		/// Write.
		/// </summary>
		readonly List<CellRangePair> changedItems;
		public MergedCellCollectionRangeRemovedHistoryItem(Worksheet worksheet, CellRange range, RemoveCellMode mode, List<CellRangePair> changedItems)
			: base(worksheet) {
			this.range = range;
			this.mode = mode;
			this.changedItems = changedItems;
		}
		protected WorkbookDataContext DataContext { get { return Workbook.DataContext; } }
		protected List<CellRangePair> ChangedItems { get { return changedItems; } }
		protected override void RedoCore() {
			RemoveRangeNotificationContext ctx = new RemoveRangeNotificationContext(DataContext) { Mode = mode, Range = range };
			MergedCellCollectionRemoveTreeModifier modifier = new MergedCellCollectionRemoveTreeModifier(Worksheet, ctx);
			Worksheet.MergedCells.OnRangeRemovingFromHistory(modifier, null);
		}
		protected override void UndoCore() {
			// ShiftCellsLeft is undone with ShiftCellsRight. Any other remove mode, for example
			// ShiftCellsUp, is undone with ShiftCellsDown.
			InsertRangeNotificationContext ctx = new InsertRangeNotificationContext(DataContext) { Mode = mode == RemoveCellMode.ShiftCellsLeft ? InsertCellMode.ShiftCellsRight : InsertCellMode.ShiftCellsDown, Range = range };
			MergedCellCollectionInsertTreeModifier modifier = new MergedCellCollectionInsertTreeModifier(Worksheet, ctx);
			ModifyCollectionOnUndo(modifier);
		}
		/// <summary>
		/// The hook receives the insert modifier already built by UndoCore. The base version passes
		/// null for removed ranges.
		/// </summary>
		protected virtual void ModifyCollectionOnUndo(MergedCellCollectionInsertTreeModifier modifier) {
			Worksheet.MergedCells.OnRangeInsertingFromHistory(modifier, changedItems, null);
		}
		public override void Write(IHistoryWriter writer) {
			base.Write(writer);
			writer.Write(range);
			writer.Write((byte)mode);
			// Layout: the count, then OldValue and NewValue for each pair in list order.
			writer.Write(changedItems.Count);
			for (int i = 0; i < changedItems.Count; i++) {
				writer.Write(changedItems[i].OldValue);
				writer.Write(changedItems[i].NewValue);
			}
		}
	}
}
