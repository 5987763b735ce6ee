/*
 * Supplies the linked and unlinked icons for document custom properties, either as SVG rendered at
 * the document model's DPI or as 16x16 PNG bitmaps. Both kinds are loaded from resources embedded
 * in the executing assembly. GetImage chooses the path from the static IsSvgAllowed switch, so set
 * the switch before calling it. The SVG and bitmap getters can also be called directly, and then
 * the switch has no effect.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Reflection;
using DevExpress.Data.Utils;
using DevExpress.Utils.Svg;
using DevExpress.XtraSpreadsheet.Layout;
using DevExpress.Utils.Drawing;
using DevExpress.Data.Utils.HtmlExport;
using DevExpress.Printing.Core;
using DevExpress.Office.Model;
using DevExpress.Utils.Design;
namespace DevExpress.XtraSpreadsheet.Model {
    public static class DocumentCustomPropertyImages {
        const string resourceSvgPath = @"DevExpress.XtraSpreadsheet.Images.Svg.";

        const string linkedSvgImage = @"LinkDefinedName.svg";

        const string unlinkedSvgImage = @"UnlinkDefinedName.svg";

        const string resourcePath = @"DevExpress.XtraSpreadsheet.Images.";

        const string linkedImage = @"LinkDefinedName_16x16.png";

        const string unlinkedImage = @"UnlinkDefinedName_16x16.png";
        /// <summary>
        /// Shared by every caller in the process and false by default, so GetImage returns PNG
        /// bitmaps until this is set.
        /// </summary>
        public static bool IsSvgAllowed { get; set; }
        public static Image GetImage(bool isLinked) {
            if(!IsSvgAllowed)
                return GetBitmapImage(isLinked);
            return GetSvgImage(isLinked);
        }
        public static Image GetSvgImage(bool isLinked) {
            // True selects the linked icon and false the unlinked one. SVG and PNG files sit under
            // different resource prefixes.
            string imageName = isLinked ? linkedSvgImage : unlinkedSvgImage;
            Stream stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceSvgPath + imageName);
            SvgBitmap bmp = SvgBitmap.FromStream(stream);
            return bmp.Render(null, HighDpiUnitCalculator.GetScaleFactor(DocumentModelBase<DevExpress.Spreadsheet.DocumentFormat>.Dpi), Utils.DefaultBoolean.Default, Utils.DefaultBoolean.Default);
        }
        public static Image GetBitmapImage(bool isLinked) {
            string imageName = isLinked ? linkedImage : unlinkedImage;
            Stream stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourcePath + imageName);
            return (Bitmap)ImageTool.ImageFromStream(stream);
        }
    }
}
