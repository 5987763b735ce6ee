/*
 * Bit-flag sides, e.g. TopLeft 3 = Left 1 | Top 2.
 */
namespace DevExpress.XtraSpreadsheet.TileLayout.View {
	public enum PanePosition {
		Left = 1,
		Top = 2,
		Right = 4,
		Bottom = 8,
		TopLeft = 3,
		TopRight = 6,
		BottomLeft = 9,
		BottomRight = 12,
		All = 15,
	}
}
