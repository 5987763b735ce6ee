/*
 * Visitor over drawing boxes, with one Visit overload for each of six box kinds.
 */
namespace DevExpress.XtraSpreadsheet.TileLayout {
	public interface IDrawingBoxVisitor {
		void Visit(PictureBox value);
		void Visit(ChartBox value);
		void Visit(ShapeBox value);
		void Visit(GroupShapeBox value);
		void Visit(UnsupportedChartBox value);
		void Visit(SlicerBox value);
	}
}
