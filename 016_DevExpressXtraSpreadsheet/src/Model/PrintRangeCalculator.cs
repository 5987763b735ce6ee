/*
 * A print-time view range calculator that places drawing objects by their actual anchor points
 * when it works out the range.
 */
namespace DevExpress.XtraSpreadsheet.Model {
    public class PrintRangeCalculator : ViewRangeCalculator {
        public PrintRangeCalculator(Worksheet sheet) : base(sheet) {
        }
        protected override AnchorPointPair GetDrawingObjectAnchorPoints(IDrawingObject drawingObject) {
            return drawingObject.GetActualAnchorPoints();
        }
    }
}
