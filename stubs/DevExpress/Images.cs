// Stand-in for DevExpress.Images (the suite's built-in image gallery): images are blank placeholders of the asked size.
using System.Drawing;
using DevExpress.Utils.Design;

namespace DevExpress.Images
{
    public partial class ImageResourceCache
    {
        public static ImageResourceCache Default { get; } = new ImageResourceCache();
        /// <summary>
        /// Blank 32- or 16-pixel square, by whether uri holds 32x32; DevExpress returns the actual
        /// picture.
        /// </summary>
        public Image GetImage(string uri) { return new Bitmap(uri != null && uri.Contains("32x32") ? 32 : 16, uri != null && uri.Contains("32x32") ? 32 : 16); }
        public Image GetImageById(string id, ImageSize size, ImageType type) { int s = size == ImageSize.Size32x32 ? 32 : 16; return new Bitmap(s, s); }
        public Image GetImageById(string id, ImageSize size) { return GetImageById(id, size, ImageType.Colored); }
        public DevExpress.Utils.Svg.SvgImage GetSvgImageById(string id) { return new DevExpress.Utils.Svg.SvgImage(); }
        public DevExpress.Utils.Svg.SvgImage GetSvgImage(string uri) { return new DevExpress.Utils.Svg.SvgImage(); }
    }
}
