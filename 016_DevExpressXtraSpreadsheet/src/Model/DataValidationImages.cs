/*
 * Renders the error, warning and information icons for data validation alerts from SVG resources
 * embedded in the executing assembly. Each public getter only picks a file name. GetSvgImageCore
 * adds the shared resource prefix, loads the stream, parses it as an SvgBitmap and renders it to
 * an Image.
 */
using DevExpress.Data.Utils;
using DevExpress.Printing.Core;
using DevExpress.Utils.Design;
using DevExpress.Utils.Drawing;
using DevExpress.Utils.Svg;
using System.Drawing;
using System.IO;
using System.Reflection;
using DevExpress.Office.Model;

namespace DevExpress.XtraSpreadsheet.Model {
    public static class DataValidationImages {
        const string resourceSvgPath = @"DevExpress.XtraSpreadsheet.Images.Svg.";

        const string svgInfoImage = @"Info.svg";

        const string svgErrorImage = @"Error.svg";

        const string svgWarningImage = @"Warning.svg";
        public static Image GetSvgErrorImage() {
            return GetSvgImageCore(svgErrorImage);
        }
        public static Image GetSvgWarningImage() {
            return GetSvgImageCore(svgWarningImage);
        }
        public static Image GetSvgInfoImage() {
            return GetSvgImageCore(svgInfoImage);
        }
        static Image GetSvgImageCore(string imageName) {
            Stream stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceSvgPath + imageName);
            SvgBitmap bmp = SvgBitmap.FromStream(stream);
            // The scale factor comes from the document model's static Dpi, so the image size
            // follows that setting.
            return bmp.Render(null, HighDpiUnitCalculator.GetScaleFactor(DocumentModelBase<DevExpress.Spreadsheet.DocumentFormat>.Dpi), Utils.DefaultBoolean.Default, Utils.DefaultBoolean.Default);
        }
    }
}
