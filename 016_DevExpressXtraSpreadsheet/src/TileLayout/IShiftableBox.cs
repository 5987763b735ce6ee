/*
 * Lets a box create a counterpart shifted by horizontal and vertical offsets.
 */
namespace DevExpress.XtraSpreadsheet.TileLayout {
	public interface IShiftableBox {
		IShiftableBox CreateShifted(int offsetX, int offsetY);
	}
}
