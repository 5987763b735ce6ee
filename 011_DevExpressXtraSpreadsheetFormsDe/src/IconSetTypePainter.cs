/*
 * Paints an image combo box's edit area: a localized "Custom" caption when the icon set is custom,
 * otherwise the icon strip for the enum value named by the display text.
 */
using System;
using System.Drawing;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraSpreadsheet.Localization;
using DevExpress.XtraSpreadsheet.Model;
namespace DevExpress.XtraSpreadsheet.Forms.Design {
	#region IconSetType Painter
	public class IconSetTypePainter : ImageComboBoxEditPainter {
		/// <summary>
		/// Empty override, so no focus rectangle is drawn.
		/// </summary>
		protected override void DrawFocusRect(ControlGraphicsInfoArgs info) {
		}
		protected override void DrawText(ControlGraphicsInfoArgs info) {
			TextEditViewInfo editInfo = info.ViewInfo as TextEditViewInfo;
			if (IconsImageInfo.IsCustom) {
				DrawString(info, editInfo.MaskBoxRect, XtraSpreadsheetLocalizer.GetString(XtraSpreadsheetStringId.Caption_Custom), AppearanceObject.ControlAppearance);
				return;
			}
			string iconSetType = editInfo.DisplayText;
			// Empty display text draws nothing.
			if (String.IsNullOrEmpty(iconSetType))
				return;
			int verticalOffset = 1;
			int horizontalOffset = editInfo.MaskBoxRect.X;
			// Centers the image vertically, one pixel lower; e.g. height 20 and image height 16
			// give 10 - 8 + 1 = 3.
			int imageIndex = info.Bounds.Height / 2 - IconsImageInfo.ImageHeight / 2 + verticalOffset;
			Image image = IconsImageInfo.GetImage(GetIconSetType(iconSetType));
			info.Graphics.DrawImage(image, new Point(horizontalOffset, imageIndex));
		}
		IconSetType GetIconSetType(string iconSetType) {
			// Enum.Parse throws if the text names no IconSetType member.
			return (IconSetType)Enum.Parse(typeof(IconSetType), iconSetType);
		}
	}
	#endregion
}
