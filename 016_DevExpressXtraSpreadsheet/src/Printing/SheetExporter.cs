/*
 * Base for exporters that turn a sheet's page layout into print bricks of a PrintingSystemBase.
 * Its factory methods create each kind of brick and position it through InitializeVisualBrick,
 * converting layout bounds with the subclass's Converter, optionally scaled. It also provides
 * fixed print skin colors, black-and-white text colors and font selection with character
 * substitution, which the fill and header/footer exporters call. Subclasses supply the Converter
 * and implement ExportPageContent for a page.
 */
#region Using Directives

using DevExpress.Export.Xl;
using DevExpress.Office;
using DevExpress.Office.Drawing;
using DevExpress.Office.Layout;
using DevExpress.Office.Printing;
using DevExpress.Utils;
using DevExpress.XtraSpreadsheet.Layout;
using DevExpress.XtraSpreadsheet.Model;
using DevExpress.XtraSpreadsheet.TileLayout;
using DevExpress.XtraSpreadsheet.TileLayout.Print;
using System.Drawing;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.Native;

#endregion

namespace DevExpress.XtraSpreadsheet.Printing {
	public abstract class SheetExporter : IDocumentModelSkinColorProvider {
		readonly DocumentModel documentModel;
		readonly PrintingSystemBase printingSystem;
		/// <summary>
		/// Document-unit converter at the model's screen DPI. It is given to the text, rect, image,
		/// label and diagonal border bricks, but not to the gradient or pattern bricks.
		/// </summary>
		DocumentLayoutUnitConverter layoutUnitDocumentConverter;
		protected internal abstract IConverter Converter { get; }
		protected SheetExporter(DocumentModel documentModel, PrintingSystemBase printingSystem) {
			this.documentModel = documentModel;
			this.printingSystem = printingSystem;
			this.layoutUnitDocumentConverter = DocumentLayoutUnitConverter.Create(DocumentLayoutUnit.Document, documentModel.ScreenDpi);
		}
		/// <summary>
		/// Fixed print skin: no gridline color, black text and a transparent background.
		/// </summary>
		public Color SkinGridlineColor { get { return DXColor.Empty; } }
		public Color SkinForeColor { get { return DXColor.Black; } }
		public Color SkinBackColor { get { return DXColor.Transparent; } }
		public DocumentModel DocumentModel { get { return documentModel; } }
		public DocumentLayoutUnitConverter LayoutUnitDocumentConverter { get { return layoutUnitDocumentConverter; } }
		public DocumentLayoutUnitConverter LayoutUnitConverter { get { return documentModel.LayoutUnitConverter; } }
		public bool BlackAndWhite { get; set; }
		/// <summary>
		/// The container is drawn with clipping on before the DrawingExporter fills it with
		/// content.
		/// </summary>
		protected DrawingExporter CreateDrawingExporter(Rectangle brickBounds, Point location, float scaleFactor) {
			TransformationBrick brick = DrawContainer(brickBounds, false);
			return new DrawingExporter(brick, location, scaleFactor, this);
		}
		/// <summary>
		/// Containers are drawn to the graph as soon as they are created, unlike the factory bricks
		/// below, which are only initialized. Hit testing is turned off.
		/// </summary>
		public TransformationBrick DrawContainer(RectangleF bounds, bool noClip) {
			TransformationBrick brick = new TransformationBrick();
			brick.NoClip = noClip;
			brick.Rect = Converter.Convert(bounds);
			brick.IsHitTestAllowed = false;
			printingSystem.Graph.DrawBrick(brick);
			return brick;
		}
		public TransformationBrick DrawContainer(RectangleF bounds, bool noClip, float scaleFactor) {
			TransformationBrick brick = new TransformationBrick();
			brick.NoClip = noClip;
			brick.Rect = Converter.Convert(bounds, scaleFactor);
			brick.IsHitTestAllowed = false;
			printingSystem.Graph.DrawBrick(brick);
			return brick;
		}
		/// <summary>
		/// The panel cannot be split across pages horizontally or vertically, and it has a
		/// transparent background and no border.
		/// </summary>
		public PanelBrick CreateClipBrick(RectangleF bounds, bool noClip) {
			PanelBrick panel = new PanelBrick();
			panel.SeparableHorz = false;
			panel.SeparableVert = false;
			panel.NoClip = noClip;
			panel.BackColor = DXColor.Transparent;
			panel.BorderWidth = 0f;
			InitializeVisualBrick(panel, bounds);
			return panel;
		}
		public OfficeRectBrick CreateOfficeRectBrick(Rectangle bounds) {
			OfficeRectBrick rectBrick = new OfficeRectBrick(layoutUnitDocumentConverter);
			InitializeVisualBrick(rectBrick, bounds);
			return rectBrick;
		}
		public OfficeImageBrick CreateOfficeImageBrick(RectangleF bounds) {
			OfficeImageBrick imageBrick = new OfficeImageBrick(layoutUnitDocumentConverter);
			InitializeVisualBrick(imageBrick, bounds);
			return imageBrick;
		}
		public OfficeImageBrick CreateOfficeImageBrick(RectangleF bounds, float scaleFactor) {
			OfficeImageBrick imageBrick = new OfficeImageBrick(layoutUnitDocumentConverter);
			InitializeVisualBrick(imageBrick, bounds, scaleFactor);
			return imageBrick;
		}
		public OfficeTextBrick CreateOfficeTextBrick(RectangleF bounds) {
			OfficeTextBrick textBrick = new OfficeTextBrick(layoutUnitDocumentConverter);
			InitializeVisualBrick(textBrick, bounds);
			return textBrick;
		}
		public SpreadsheetTextBrick CreateSpreadsheetTextBrick(RectangleF bounds) {
			SpreadsheetTextBrick textBrick = new SpreadsheetTextBrick(layoutUnitDocumentConverter);
			InitializeVisualBrick(textBrick, bounds);
			return textBrick;
		}
		public TextBrick CreateLabelBrick(RectangleF bounds, int rotation) {
			SpreadsheetLabelBrick labelBrick = new SpreadsheetLabelBrick(layoutUnitDocumentConverter);
			labelBrick.Angle = rotation;
			InitializeVisualBrick(labelBrick, bounds);
			return labelBrick;
		}
		public GradientRectBrick CreateGradientRectBrick(IGradientFillInfo gradientFill, Rectangle bounds) {
			GradientRectBrick gradientBrick = new GradientRectBrick(documentModel, gradientFill);
			InitializeVisualBrick(gradientBrick, bounds);
			return gradientBrick;
		}
		public PatternRectBrick CreatePatternRectBrick(XlPatternType type, Color backColor, Color foreColor, Rectangle bounds) {
			PatternRectBrick patternBrick = new PatternRectBrick(type, backColor, foreColor);
			InitializeVisualBrick(patternBrick, bounds);
			return patternBrick;
		}
		public DiagonalBorderLineBrick CreateDiagonalBorderBrick(RectangleF bounds) {
			DiagonalBorderLineBrick borderBrick = new DiagonalBorderLineBrick(layoutUnitDocumentConverter);
			InitializeVisualBrick(borderBrick, bounds);
			return borderBrick;
		}
		/// <summary>
		/// Positions a brick at bounds converted by the subclass's Converter. The overload below
		/// also applies a scale factor, and the WithoutConversion variant uses the bounds as given.
		/// </summary>
		public void InitializeVisualBrick(VisualBrick brick, RectangleF brickBounds) {
			VisualBrickHelper.InitializeBrick(brick, printingSystem, Converter.Convert(brickBounds));
		}
		public void InitializeVisualBrick(VisualBrick brick, RectangleF brickBounds, float scaleFactor) {
			VisualBrickHelper.InitializeBrick(brick, printingSystem, Converter.Convert(brickBounds, scaleFactor));
		}
		public void InitializeVisualBrickWithoutConversion(VisualBrick brick, RectangleF brickBounds) {
			VisualBrickHelper.InitializeBrick(brick, printingSystem, brickBounds);
		}
		public void DrawBrick(VisualBrick brick) {
			printingSystem.Graph.DrawBrick(brick);
		}
		/// <summary>
		/// Returns the font unchanged for null or empty text, even when scaled. Otherwise it scans
		/// the text from the last character backward, and the first character missing from the
		/// font's character set picks a substitute font, after which the scan stops. If the scale
		/// is not 1 or a substitute was found, a matching font is built in the cache with the
		/// scaled size and the rotation in degrees. If the cache returns -1, the original font is
		/// kept.
		/// </summary>
		public Font GetBrickFont(FontInfo fontInfo, string text, float scaleFactor) {
			Font font = fontInfo.Font;
			if (!string.IsNullOrEmpty(text)) {
				FontCache fontCache = documentModel.FontCache;
				string fontName = font.Name;
				string currentFontName = fontName;
				FontCharacterSet characterSet = fontCache.GetFontCharacterSet(fontName);
				for (int i = text.Length - 1; i >= 0; i--) {
					char ch = text[i];
					if (!characterSet.ContainsChar(ch)) {
						currentFontName = fontCache.FindSubstituteFont(fontName, ch);
						break;
					}
				}
				if (scaleFactor != 1.0f ||fontName != currentFontName) {
					float sizeInDocumentUnits = LayoutUnitConverter.PointsToFontUnitsF(font.SizeInPoints * scaleFactor);
					sizeInDocumentUnits *= 2f;
					int degree = documentModel.UnitConverter.ModelUnitsToDegree(fontInfo.TextRotation);
					int fontIndex = fontCache.CalcNormalFontIndex(currentFontName, (int) sizeInDocumentUnits,
						fontInfo.Bold, fontInfo.Italic, fontInfo.Strikeout, fontInfo.Underline, degree);
					if (fontIndex != -1)
						font = fontCache[fontIndex].Font;
				}
			}
			return font;
		}
		/// <summary>
		/// Black-and-white printing always gives black. A transparent or empty color gives the skin
		/// fore color, which is black. Any other color is returned unchanged.
		/// </summary>
		public Color GetTextColor(Color textColor) {
			if (BlackAndWhite)
				return DXColor.Black;
			if (DXColor.IsTransparentOrEmpty(textColor))
				return SkinForeColor;
			return textColor;
		}
		public abstract void ExportPageContent(Page page);
	}
}
