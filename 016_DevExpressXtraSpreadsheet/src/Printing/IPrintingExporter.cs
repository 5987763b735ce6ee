/*
 * Defines what a printing exporter offers to spreadsheet drawing code. It gives access to the
 * document model, the printing system, two layout unit converters and the default font. It also
 * provides factories that create or initialise bricks for containers, clipping, rectangles,
 * images, text, labels, gradient and pattern fills, and diagonal borders. Skin colours come
 * through the inherited provider interface.
 */
namespace DevExpress.XtraSpreadsheet.Printing {
	using System.Drawing;
	using DevExpress.Export.Xl;
	using DevExpress.XtraSpreadsheet.Model;
	using DevExpress.Office.Drawing;
	using DevExpress.Office.Layout;
	using DevExpress.XtraPrinting;
	using DevExpress.Office.Printing;
	public interface IPrintingExporter: IDocumentModelSkinColorProvider {
		DocumentModel DocumentModel { get; }
		DevExpress.XtraPrinting.PrintingSystemBase PrintingSystem { get; }
		DocumentLayoutUnitConverter LayoutUnitConverter { get; }
		DocumentLayoutUnitConverter LayoutUnitDocumentConverter { get; }
		FontInfo DefaultFontInfo { get; }
		TransformationBrick DrawContainer(RectangleF bounds, bool noClip);
		TransformationBrick DrawContainer(RectangleF bounds, bool noClip, float scaleFactor);
		PanelBrick CreateClipBrick(RectangleF bounds, bool noClip);
		/// <summary>
		/// Rect, gradient and pattern bricks take integer Rectangle bounds, while the other
		/// factories take RectangleF.
		/// </summary>
		OfficeRectBrick CreateOfficeRectBrick(Rectangle bounds);
		OfficeImageBrick CreateOfficeImageBrick(RectangleF brickBounds);
		OfficeImageBrick CreateOfficeImageBrick(RectangleF brickBounds, float scaleFactor);
		SpreadsheetTextBrick CreateSpreadsheetTextBrick(RectangleF brickBounds);
		TextBrick CreateLabelBrick(RectangleF brickBounds, int rotation);
		GradientRectBrick CreateGradientRectBrick(IGradientFillInfo gradientFill, Rectangle brickBounds);
		/// <summary>
		/// A pattern brick receives its type and both colors separately. A gradient brick receives
		/// all its fill settings as a single IGradientFillInfo.
		/// </summary>
		PatternRectBrick CreatePatternRectBrick(XlPatternType type, Color backColor, Color foreColor, Rectangle brickBounds);
		DiagonalBorderLineBrick CreateDiagonalBorderBrick(RectangleF brickBounds);
		void InitializeVisualBrick(VisualBrick brick, RectangleF brickBounds);
		void InitializeVisualBrick(VisualBrick brick, RectangleF brickBounds, float scaleFactor);
		void DrawBrick(VisualBrick brick);
		Font GetBrickFont(FontInfo fontInfo, string text, float scaleFactor);
	}
}
