/*
 * Records an undoable cell-range insertion in the worksheet's merged-cell collection, together
 * with the merged ranges that were deleted by it. Redo replays the insertion through an insert
 * tree modifier built from range and mode. Undo builds the opposite removal context and hands
 * removedItems to the collection's removal from history.
 */
namespace DevExpress.XtraSpreadsheet.Model.History {
	using System.Collections.Generic;
	using DevExpress.Office.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Export;
	public class MergedCellCollectionRangeInsertedWithDelHistoryItem : SpreadsheetHistoryItem {
		readonly CellRange range;
		readonly InsertCellMode mode;
		/// <summary>
		/// The list is held by reference and written out in full by Write.
		/// </summary>
		readonly List<CellRange> removedItems;
		public MergedCellCollectionRangeInsertedWithDelHistoryItem(Worksheet worksheet, CellRange range, InsertCellMode mode, List<CellRange> removedItems)
			: base(worksheet) {
			this.range = range;
			this.mode = mode;
			this.removedItems = removedItems;
		}
		WorkbookDataContext DataContext { get { return Workbook.DataContext; } }
		protected override void RedoCore() {
			InsertRangeNotificationContext ctx = new InsertRangeNotificationContext(DataContext) { Mode = mode, Range = range };
			MergedCellCollectionInsertTreeModifier modifier = new MergedCellCollectionInsertTreeModifier(Worksheet, ctx);
			Worksheet.MergedCells.OnRangeInsertingFromHistory(modifier);
		}
		protected override void UndoCore() {
			// ShiftCellsRight is undone with ShiftCellsLeft. Any other insert mode, such as
			// ShiftCellsDown, is undone with ShiftCellsUp.
			RemoveRangeNotificationContext ctx = new RemoveRangeNotificationContext(DataContext) { Mode = mode == InsertCellMode.ShiftCellsRight ? RemoveCellMode.ShiftCellsLeft : RemoveCellMode.ShiftCellsUp, Range = range };
			MergedCellCollectionRemoveTreeModifier modifier = new MergedCellCollectionRemoveTreeModifier(Worksheet, ctx);
			Worksheet.MergedCells.OnRangeRemovingFromHistory(modifier, removedItems);
		}
		public override void Write(IHistoryWriter writer) {
			base.Write(writer);
			writer.Write(range);
			writer.Write((byte)mode);
			// The count precedes the ranges so a reader knows how many to read back.
			writer.Write(removedItems.Count);
			// Inside the loop, range is the list element, hiding the field of the same name.
			foreach (CellRange range in removedItems) {
				writer.Write(range);
			}
		}
	}
}
