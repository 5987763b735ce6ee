/*
 * Extends the merged-cell removal history item with the merged ranges the removal deleted. Undo
 * passes these ranges along with the changed pairs, and Write appends them after the base data.
 */
namespace DevExpress.XtraSpreadsheet.Model.History {
	using System.Collections.Generic;
	using DevExpress.Office.History;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm;
	using DevExpress.XtraSpreadsheet.DocumentFormats.Sdm.Export;
	public class MergedCellCollectionRangeRemovedWithDelHistoryItem : MergedCellCollectionRangeRemovedHistoryItem {
		readonly List<CellRange> removedItems;
		public MergedCellCollectionRangeRemovedWithDelHistoryItem(Worksheet worksheet, CellRange range, RemoveCellMode mode, List<CellRangePair> changedItems, List<CellRange> removedItems)
			: base(worksheet, range, mode, changedItems) {
			this.removedItems = removedItems;
		}
		protected override void ModifyCollectionOnUndo(MergedCellCollectionInsertTreeModifier modifier) {
			// Same call as the base hook, but with removedItems in place of null.
			Worksheet.MergedCells.OnRangeInsertingFromHistory(modifier, ChangedItems, removedItems);
		}
		public override void Write(DevExpress.Office.History.IHistoryWriter writer) {
			base.Write(writer);
			// Appended after the base layout as a count followed by each range.
			writer.Write(removedItems.Count);
			foreach (CellRange range in removedItems) {
				writer.Write(range);
			}
		}
	}
}
