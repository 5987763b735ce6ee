/*
 * Records an undoable cell-range insertion in the worksheet's merged-cell collection when no
 * merged ranges were deleted. Redo replays the insertion through an insert tree modifier built
 * from range and mode. Undo replays the opposite removal, with no list of deleted ranges.
 */
namespace DevExpress.XtraSpreadsheet.Model.History {
	using DevExpress.Office.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Export;
	public class MergedCellCollectionRangeInsertedWithoutDelHistoryItem : SpreadsheetHistoryItem {
		readonly CellRange range;
		readonly InsertCellMode mode;
		public MergedCellCollectionRangeInsertedWithoutDelHistoryItem(Worksheet worksheet, CellRange range, InsertCellMode mode)
			: base(worksheet) {
			this.range = range;
			this.mode = mode;
		}
		WorkbookDataContext DataContext { get { return Workbook.DataContext; } }
		protected override void RedoCore() {
			InsertRangeNotificationContext ctx = new InsertRangeNotificationContext(DataContext) { Mode = mode, Range = range };
			MergedCellCollectionInsertTreeModifier modifier = new MergedCellCollectionInsertTreeModifier(Worksheet, ctx);
			Worksheet.MergedCells.OnRangeInsertingFromHistory(modifier);
		}
		protected override void UndoCore() {
			// The opposite mode of ShiftCellsRight is ShiftCellsLeft. Every other insert mode maps
			// to ShiftCellsUp.
			RemoveRangeNotificationContext ctx = new RemoveRangeNotificationContext(DataContext) { Mode = mode == InsertCellMode.ShiftCellsRight ? RemoveCellMode.ShiftCellsLeft : RemoveCellMode.ShiftCellsUp, Range = range };
			MergedCellCollectionRemoveTreeModifier modifier = new MergedCellCollectionRemoveTreeModifier(Worksheet, ctx);
			// Null is passed where the deleting variant passes its removedItems list.
			Worksheet.MergedCells.OnRangeRemovingFromHistory(modifier, null);
		}
		public override void Write(IHistoryWriter writer) {
			base.Write(writer);
			writer.Write(range);
			// The mode enum is written as a single byte.
			writer.Write((byte)mode);
		}
	}
}
