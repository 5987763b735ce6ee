/*
 * Draws a page's header or footer as print bricks. It picks the header or footer item for the page
 * and lays out its left, center and right sections as rich text. Each text run becomes a text
 * brick, or an image panel where the section's picture goes, and all of them are added to one
 * transparent panel drawn through the SheetExporter. Text is laid out by a calculator built once
 * per instance at scale 1, and the scale factor is applied when bounds and fonts are converted.
 * TotalPagesCount is handed to that calculator with every section. Pictures are converted to
 * grayscale when the sheet exporter prints in black and white.
 */
#region Using Directives

using DevExpress.Utils;
using DevExpress.XtraSpreadsheet.Printing;
using DevExpress.XtraSpreadsheet.Layout;
using DevExpress.XtraSpreadsheet.TileLayout.Print;
using DevExpress.Office.Drawing;
using DevExpress.Export.Xl;
using DevExpress.XtraSpreadsheet.Model;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System;
using DevExpress.XtraSpreadsheet.TileLayout;
using DevExpress.Office.Printing;
using DevExpress.XtraPrinting;

#endregion

namespace DevExpress.XtraSpreadsheet.Printing {
	public class HeaderFooterExporter {
		readonly  SheetExporter sheetExporter;
		readonly  HeaderFooterLayout headerFooterLayout;
		readonly PrintingHeaderFooterRichTextCalculator richTextCalculator;

		public HeaderFooterExporter(HeaderFooterLayout headerFooterLayout, SheetExporter sheetExporter) {
			this.headerFooterLayout = headerFooterLayout;
			this.sheetExporter = sheetExporter;
			richTextCalculator = CreateRichTextCalculator();
		}
		IConverter Converter { get { return sheetExporter.Converter; } }
		public int TotalPagesCount { get; set; }
		PrintingHeaderFooterRichTextCalculator CreateRichTextCalculator() {
			DocumentModel model = sheetExporter.DocumentModel;
			return new PrintingHeaderFooterRichTextCalculator(model, 1.0f);
		}
		/// <summary>
		/// pageIndex selects which header variant applies. printablePageIndex is the page index
		/// passed on to the rich-text layout.
		/// </summary>
		public void DrawHeader(int pageIndex, int printablePageIndex, float scaleFactor) {
			DrawHeaderFooter(headerFooterLayout.GetActualHeader(pageIndex), printablePageIndex, scaleFactor, true);
		}
		public void DrawFooter(int pageIndex, int printablePageIndex, float scaleFactor) {
			DrawHeaderFooter(headerFooterLayout.GetActualFooter(pageIndex), printablePageIndex, scaleFactor, false);
		}
		void DrawHeaderFooter(HeaderFooterLayoutItem layoutItem, int printablePageIndex, float scaleFactor, bool isHeader) {
			// When a page has no header or footer item, nothing is drawn, not even the panel.
			if (layoutItem == null)
				return;
			// When ScaleWithDoc is off, the header or footer keeps its size whatever scale the
			// sheet is printed at.
			if (!headerFooterLayout.HeaderFooter.ScaleWithDoc)
				scaleFactor = 1f;
			// The panel is positioned at TotalBounds without conversion. The section text is laid
			// out in a box whose size comes from CorrectHeaderFooterSize.
			PanelBrick headerFooterPanel = CreateHeaderFooterPanel(headerFooterLayout.TotalBounds);
			Size headerFooterSize = CorrectHeaderFooterSize(headerFooterLayout.TotalBounds, scaleFactor);
			AddHeaderFooterBrick(headerFooterPanel, headerFooterSize, layoutItem.Left, printablePageIndex, isHeader, scaleFactor);
			AddHeaderFooterBrick(headerFooterPanel, headerFooterSize, layoutItem.Center, printablePageIndex, isHeader, scaleFactor);
			AddHeaderFooterBrick(headerFooterPanel, headerFooterSize, layoutItem.Right, printablePageIndex, isHeader, scaleFactor);
			sheetExporter.DrawBrick(headerFooterPanel);
		}
		/// <summary>
		/// Converts the bounds to layout units and divides them by the scale factor. For example, a
		/// width of 600 at 0.5 gives 1200. Text is laid out in that box, and its part bounds later
		/// go through Converter.Convert with the same factor.
		/// </summary>
		Size CorrectHeaderFooterSize(Rectangle headerFooterBounds, float scaleFactor) {
			Size brickSize = sheetExporter.LayoutUnitConverter.DocumentsToLayoutUnits(headerFooterBounds).Size;
			if (scaleFactor != 1)
				brickSize = new Size((int)Math.Round(brickSize.Width / scaleFactor), (int)Math.Round(brickSize.Height / scaleFactor));
			return brickSize;
		}
		PanelBrick CreateHeaderFooterPanel(RectangleF bounds) {
			PanelBrick panelBrick = new PanelBrick();
			panelBrick.NoClip = false;
			panelBrick.BackColor = DXColor.Transparent;
			panelBrick.BorderWidth = 0f;
			sheetExporter.InitializeVisualBrickWithoutConversion(panelBrick, bounds);
			return panelBrick;
		}
		/// <summary>
		/// An empty section adds nothing. Each rich-text part becomes one brick. When the section
		/// has a picture, the part at the calculator's PicturePartIndex is drawn as that picture
		/// instead of as text.
		/// </summary>
		void AddHeaderFooterBrick(PanelBrick headerFooterPanel, Size headerFooterSize, HeaderFooterLayoutItemPart item, int pageIndex, bool isHeader, float scaleFactor) {
			if (item.IsEmpty)
				return;
			bool hasPicture = item.PictureBox != null;
			RichTextContent richTextContent = CreateRichTextContent(item, headerFooterSize, pageIndex, isHeader, headerFooterLayout.HeaderFooter.Sheet);
			List<RichTextPart> richTextParts = richTextContent.Parts;
			for (int i = 0; i < richTextParts.Count; i++) {
				Brick brick;
				if (hasPicture && i == richTextCalculator.PicturePartIndex) {
					brick = CreateHeaderFooterImagePanel(item.PictureBox, richTextParts[i].Bounds, scaleFactor);
				} else {
					brick = CreateHeaderFooterTextBrick(richTextParts[i], scaleFactor);
				}
				headerFooterPanel.Bricks.Add(brick);
			}
		}
		RichTextContent CreateRichTextContent(HeaderFooterLayoutItemPart item, Size boundsSize, int pageIndex, bool isHeader, InternalSheetBase sheet) {
			XlHorizontalAlignment horizAlignment = GetHorizontalAlignment(item.Section);
			// Headers are aligned to the top of the box and footers to the bottom. The horizontal
			// alignment follows the section.
			XlVerticalAlignment verticalAlignment = isHeader ? XlVerticalAlignment.Top : XlVerticalAlignment.Bottom;
			RichTextContent richTextContent = richTextCalculator.CreateRichTextContent(item, boundsSize, pageIndex, TotalPagesCount, horizAlignment, 1.0f, sheet);
			// Placement is corrected inside a box at the origin that is exactly boundsSize, so the
			// part bounds are relative to the header/footer panel.
			richTextCalculator.CorrectRichTextPlacement(richTextContent, new Rectangle(Point.Empty, boundsSize), horizAlignment, verticalAlignment);
			return richTextContent;
		}
		/// <summary>
		/// Left maps to Left and Center to Center. Any other section is aligned Right.
		/// </summary>
		XlHorizontalAlignment GetHorizontalAlignment(HeaderFooterSection section) {
			if (section == HeaderFooterSection.Left)
				return XlHorizontalAlignment.Left;
			if (section == HeaderFooterSection.Center)
				return XlHorizontalAlignment.Center;
			return XlHorizontalAlignment.Right;
		}
		TextBrick CreateHeaderFooterTextBrick(RichTextPart part, float scaleFactor) {
			TextBrick textBrick = new SpreadsheetTextBrick(sheetExporter.LayoutUnitDocumentConverter);
			RectangleF bounds = Converter.Convert(part.Bounds, scaleFactor);
			// The width is widened to int.MaxValue. Combined with NoWrap and NoClip, this keeps a
			// run from being wrapped or cut at its measured width.
			bounds = new RectangleF(bounds.X, bounds.Y, int.MaxValue, bounds.Height);
			textBrick.Rect = bounds;
			textBrick.NoClip = true;
			textBrick.BackColor = Color.Transparent;
			textBrick.Text = part.Text;
			textBrick.ForeColor = sheetExporter.GetTextColor(part.Color);
			// GetBrickFont may return a substitute font for characters the font lacks, or a scaled
			// size, instead of the part's own font.
			textBrick.Font = sheetExporter.GetBrickFont(part.FontInfo, part.Text, scaleFactor);
			textBrick.StringFormat = new BrickStringFormat(StringFormatFlags.FitBlackBox | StringFormatFlags.NoWrap | StringFormatFlags.NoClip);
			return textBrick;
		}
		PanelBrick CreateHeaderFooterImagePanel(HeaderFooterPictureBox pictureBox, RectangleF bounds, float scaleFactor) {
			// The image panel takes the part's location but the picture's clip size. Because the
			// panel keeps clipping on, a larger image is cut to that size.
			RectangleF clipBounds = CalculateClipBounds(bounds, pictureBox.ClipSize);
			PanelBrick headerFooterImagePanel = CreateHeaderFooterPanel(Converter.Convert(clipBounds, scaleFactor));
			OfficeImageBrick imageBrick = CreateOfficeImageBrick(pictureBox.Picture, pictureBox.ImageBounds, sheetExporter.BlackAndWhite, scaleFactor);
			headerFooterImagePanel.Bricks.Add(imageBrick);
			return headerFooterImagePanel;
		}
		RectangleF CalculateClipBounds(RectangleF bounds, SizeF clipSize) {
			return new RectangleF(bounds.Location, new SizeF(clipSize.Width, clipSize.Height));
		}
		OfficeImageBrick CreateOfficeImageBrick(HFPicture picture, RectangleF bounds, bool blackAndWhite, float scaleFactor){
			OfficeImageBrick imageBrick = sheetExporter.CreateOfficeImageBrick(bounds, scaleFactor);
			Image originalImage = picture.Image.NativeImage;
			imageBrick.Image = blackAndWhite ? GetGrayscaleImage(originalImage) : originalImage;
			imageBrick.SizeMode = picture.LockAspectRatio ? ImageSizeMode.ZoomImage : ImageSizeMode.StretchImage;
			imageBrick.BackColor = DXColor.Transparent;
			// Only the grayscale copy made here is disposed with the brick. The picture's original
			// native image is never disposed through it.
			imageBrick.DisposeImage = blackAndWhite;
			return imageBrick;
		}
		public static Bitmap GetGrayscaleImage(Image original) {
			// The result is a new bitmap of the same pixel size as the original, drawn through a
			// color matrix.
			Bitmap newBitmap = new Bitmap(original.Width, original.Height);
			using (Graphics g = Graphics.FromImage(newBitmap)) {
				// GDI+ multiplies each pixel's (R,G,B,A,1) row by this matrix, so R, G and B each
				// become 0.3R+0.59G+0.11B. For example, pure red (255,0,0) becomes about
				// (77,77,77). Alpha passes through unchanged and no offset is added.
				ColorMatrix colorMatrix = new ColorMatrix(
				   new float[][]
				   {
						new float[] { 0.3f, 0.3f, 0.3f, 0, 0},
						new float[] { 0.59f, 0.59f, 0.59f, 0, 0},
						new float[] { 0.11f, 0.11f, 0.11f, 0, 0 },
						new float[] { 0, 0, 0, 1, 0},
						new float[] { 0, 0, 0, 0, 1}
				   });
				ImageAttributes imageAttributtes = new ImageAttributes();
				imageAttributtes.SetColorMatrix(colorMatrix);
				g.DrawImage(original,
					new Rectangle(0, 0, original.Width, original.Height),
					0, 0, original.Width, original.Height,
					GraphicsUnit.Pixel,
					imageAttributtes);
			}
			return newBitmap;
		}
	}
}
