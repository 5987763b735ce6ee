/*
 * Pairs a print pane with its clip panel. It shifts sheet rectangles by the pane's location, so
 * (150,80) in a pane at (100,50) becomes (50,30), and adds child clip panels to that pane.
 */
#region Using Directives

using System.Drawing;
using DevExpress.XtraSpreadsheet.TileLayout.Print;
using DevExpress.XtraPrinting;

#endregion

namespace DevExpress.XtraSpreadsheet.Printing {
	public class PaneInfo {
		readonly Pane pane;
		readonly PanelBrick paneClipBrick;
		public PaneInfo(Pane pane, PanelBrick paneClipBrick) {
			this.pane = pane;
			this.paneClipBrick = paneClipBrick;
		}
		public Pane Pane { get { return pane; } }
		public PanelBrick PaneClipBrick { get { return paneClipBrick; } }
		public Rectangle ExcludePaneLocation(Rectangle bounds) {
			Point paneLocation = pane.Bounds.Location;
			bounds.Offset(-paneLocation.X, -paneLocation.Y);
			return bounds;
		}
		public void AddClipBrickToPane(PanelBrick brick) {
			paneClipBrick.Bricks.Add(brick);
		}
	}
}
