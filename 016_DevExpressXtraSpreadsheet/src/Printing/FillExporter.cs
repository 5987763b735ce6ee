/*
 * Paints cell backgrounds on printed worksheet pages by turning a cell's fill into print bricks
 * inside the pane's clip panel. DrawItemBackground picks where the fill comes from: the cell's own
 * display fill, a fill shared by a range format, or the default fill. ExportFill then sends it to
 * a gradient, solid or pattern brick. Bounds are made pane-relative through PaneInfo before the
 * WorksheetExporter creates the bricks, and that exporter also supplies the skin colors this class
 * passes on to fills.
 */
#region Using Directives

using DevExpress.Utils;
using DevExpress.Office.Model;
using DevExpress.XtraSpreadsheet.Model;
using DevExpress.XtraSpreadsheet.Utils;
using DevExpress.XtraSpreadsheet.TileLayout;
using DevExpress.Export.Xl;
using DevExpress.Office.Drawing;
using System.Drawing;
using DevExpress.Office.Printing;
using DevExpress.XtraPrinting;

#endregion

namespace DevExpress.XtraSpreadsheet.Printing {
	public class FillExporter : IDocumentModelSkinColorProvider {
		WorksheetExporter baseExporter;
		PaneInfo paneInfo;
		/// <summary>
		/// Fill used when there is no layout cell, the cell has no fill of its own, or its range
		/// format has no fill.
		/// </summary>
		LayoutCellFill defaultFill;
		public FillExporter(WorksheetExporter baseExporter, PaneInfo paneInfo, LayoutCellFill defaultFill) {
			this.baseExporter = baseExporter;
			this.paneInfo = paneInfo;
			this.defaultFill = defaultFill;
		}
		#region Properties
		DocumentModel DocumentModel { get { return baseExporter.DocumentModel; } }
		/// <summary>
		/// Skin colors are forwarded from the worksheet exporter, so passing this object to the
		/// fill's Get...ByApplyingSkinColors calls resolves skin-dependent colors against the print
		/// skin.
		/// </summary>
		Color IDocumentModelSkinColorProvider.SkinGridlineColor { get { return baseExporter.SkinGridlineColor; } }
		Color IDocumentModelSkinColorProvider.SkinForeColor { get { return baseExporter.SkinForeColor; } }
		Color IDocumentModelSkinColorProvider.SkinBackColor { get { return baseExporter.SkinBackColor; } }
		#endregion
		/// <summary>
		/// The cell's own display fill wins. Next comes a range format that carries a fill. A cell
		/// whose range format has no matching fill, or a null cell, falls back to the default fill.
		/// </summary>
		public void DrawItemBackground(LayoutTileCell layoutCell, Rectangle cellBounds, LayoutTile tile, LayoutPosition layoutPosition) {
			LayoutCellFill cellFill = defaultFill;
			if (layoutCell != null) {
				if (layoutCell.DisplayFormat != null && layoutCell.DisplayFormat.Fill != null) {
					cellFill = layoutCell.DisplayFormat.Fill;
				} else if (layoutCell.HasRangeFormat) {
					// Only range formats that carry a fill are accepted. The range fill covers the
					// whole range, so the method returns without drawing a separate cell fill.
					LayoutRangeFormat rangeFormat = tile.GetRangeFormat(layoutPosition, value => value.Fill != null);
					if (rangeFormat != null) {
						ExportRangeFormatBackground(rangeFormat, cellBounds);
						return;
					}
				}
			}
			DrawCellBackground(cellFill, cellBounds);
		}

		public void DrawDefaultBackground(Rectangle cellBounds) {
			DrawCellBackground(defaultFill, cellBounds);
		}

		private void ExportRangeFormatBackground(LayoutRangeFormat rangeFormat, Rectangle cellBounds) {
			// The range's bounds are shifted by the cell's origin so they are relative to the clip
			// panel placed at the cell. For example, a range starting at x=100 with the cell at
			// x=140 gives x=-40, so the fill starts at the range's left edge and only the cell's
			// part shows.
			Rectangle layoutRectangle = baseExporter.Layout.GetAbsoluteBounds(rangeFormat.TopLeft, rangeFormat.BottomRight, paneInfo.Pane);
			layoutRectangle.Offset(-cellBounds.X, -cellBounds.Y);
			Rectangle excludedRectangle = paneInfo.ExcludePaneLocation(cellBounds);
			// This panel keeps clipping on (noClip false), which cuts the range-wide fill down to
			// this cell. It joins the pane's clip brick, and the fill brick goes inside it.
			PanelBrick brick = baseExporter.CreateClipBrick(excludedRectangle, false);
			paneInfo.AddClipBrickToPane(brick);
			ExportFill(rangeFormat.Fill, brick, layoutRectangle, false);
		}

		private void DrawCellBackground(LayoutCellFill fill, Rectangle cellBounds) {
			Rectangle excludedRectangle = paneInfo.ExcludePaneLocation(cellBounds);
			// Plain cell fills go straight into the pane's clip brick, and their fill bricks have
			// NoClip set to true.
			ExportFill(fill, paneInfo.PaneClipBrick, excludedRectangle, true);
		}

		/// <summary>
		/// An empty rectangle draws nothing. A gradient takes precedence over a pattern when both
		/// are set, and a fill with neither adds no brick.
		/// </summary>
		public void ExportFill(LayoutCellFill fill, PanelBrick panelBrik, Rectangle fillBounds, bool noClip) {
			if (fillBounds == Rectangle.Empty)
				return;
			DisplayGradientFill gradientFill = fill.GradientFill;
			if (gradientFill != null)
				ExportGradientFill(gradientFill, panelBrik, fillBounds, noClip);
			else {
				LayoutCellPatternFill patternFill = fill.PatternFill;
				if (patternFill != null)
					ExportPatternFill(patternFill, panelBrik, fillBounds, noClip);
			}
		}

		void ExportPatternFill(LayoutCellPatternFill fill, PanelBrick panelBrik, Rectangle brickBounds, bool noClip) {
			if (fill.PatternType == XlPatternType.None) return;
			Color backColor = fill.GetBackColorByApplyingSkinColors(this);
			// A solid pattern needs only the back color, drawn as a plain rectangle. Every other
			// pattern type gets a pattern brick with both the back and fore colors.
			if (fill.PatternType == XlPatternType.Solid) {
				ExportBackground(backColor, panelBrik, brickBounds, noClip);
				return;
			}
			Color foreColor = fill.GetForeColorByApplyingSkinColors(this);
			ExportPatternFillBrick(fill.PatternType, backColor, foreColor, panelBrik, brickBounds, noClip);
		}
		void ExportGradientFill(DisplayGradientFill gradientFill, PanelBrick panelBrik, Rectangle brickBounds, bool noClip) {
			GradientRectBrick gradientBrick = baseExporter.CreateGradientRectBrick(GetGradientFillInfo(DocumentModel, gradientFill.OwnerFormatCacheIndex, gradientFill.IsDifferential), brickBounds);
			gradientBrick.NoClip = noClip;
			panelBrik.Bricks.Add(gradientBrick);
		}
		void ExportBackground(Color color, PanelBrick panelBrik, Rectangle bounds, bool noClip) {
			// A transparent or empty color adds no brick, so nothing is drawn over what lies
			// beneath.
			if (DXColor.IsTransparentOrEmpty(color))
				return;
			OfficeRectBrick rectBrick = baseExporter.CreateOfficeRectBrick(bounds);
			rectBrick.BackColor = color;
			rectBrick.NoClip = noClip;
			panelBrik.Bricks.Add(rectBrick);
		}
		void ExportPatternFillBrick(XlPatternType type, Color backColor, Color foreColor, PanelBrick panelBrik, Rectangle brickBounds, bool noClip) {
			PatternRectBrick patternBrick = baseExporter.CreatePatternRectBrick(type, backColor, foreColor, brickBounds);
			patternBrick.NoClip = noClip;
			panelBrik.Bricks.Add(patternBrick);
		}
		/// <summary>
		/// The gradient parameters live in the owning format. The differential format cache or the
		/// cell format cache is indexed by OwnerFormatCacheIndex, chosen by IsDifferential.
		/// </summary>
		IGradientFillInfo GetGradientFillInfo(DocumentModel documentModel, int ownerFormatCacheIndex, bool isDifferential) {
			if (isDifferential)
				return documentModel.Cache.DifferentialFormatCache[ownerFormatCacheIndex];
			else
				return documentModel.Cache.CellFormatCache[ownerFormatCacheIndex];
		}
	}
}
