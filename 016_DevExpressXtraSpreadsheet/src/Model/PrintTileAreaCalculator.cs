/*
 * Computes a sheet's print area for tiled printing. Only drawing objects that intersect the
 * print-area range and print with the sheet are counted. Candidates are fetched with the extra
 * true argument, filtered by PrintDrawingObject and then handed to the base processing. Anchor
 * points are taken with rotation applied.
 */
using System.Collections.Generic;

namespace DevExpress.XtraSpreadsheet.Model {
    public class PrintTileAreaCalculator : PrintAreaCalculator {
        public PrintTileAreaCalculator(Worksheet sheet) : base(sheet) {
        }
        protected override List<IDrawingObject> GetIntersectedWithPrintArea(CellIntervalRange printAreaDefinedNameIntervalRange) {
            return Sheet.DrawingObjects.GetIntersectedWithPrintArea(printAreaDefinedNameIntervalRange, true);
        }
        protected override void ProcessDrawingObject(RangeIntermediateInfo result, IDrawingObject drawingObject) {
            if (PrintDrawingObject(drawingObject))
                base.ProcessDrawingObject(result, drawingObject);
        }
        /// <summary>
        /// An object qualifies only when its PrintsWithSheet flag is set and its type is one of the
        /// eight listed. A non-printing object, or any other type, returns false and is skipped.
        /// </summary>
        bool PrintDrawingObject(IDrawingObject drawing) {
            if (drawing.DrawingObject.PrintsWithSheet) {
                switch (drawing.DrawingType) {
                    case DrawingObjectType.Picture:
                    case DrawingObjectType.Chart:
                    case DrawingObjectType.Shape:
                    case DrawingObjectType.ConnectionShape:
                    case DrawingObjectType.GroupShape:
                    case DrawingObjectType.Slicer:
                    case DrawingObjectType.ChartEx:
                    case DrawingObjectType.LockedCanvas:
                        return true;
                }
            }
            return false;
        }
        protected override AnchorPointPair GetDrawingObjectAnchorPoints(IDrawingObject drawingObject) {
            return drawingObject.GetActualAnchorPointsWithRotation();
        }
    }
}
