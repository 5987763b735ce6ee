/*
 * Looks up embedded files by the manifest name "fvp3.Resources." plus the file name. Every get
 * opens a new stream and decodes a new image, so repeated reads of one property give separate
 * objects. All the icon properties go through svg(), so they return the same picture.
 */
using System.Drawing;
using System.Reflection;
using DevExpress.Utils.Svg;

namespace fvp3.Properties
{
    /// <summary>The program's pictures; each is a blank placeholder embedded under Resources/.</summary>
    internal static class Resources
    {
        /// <summary>
        /// Makes a fresh SvgImage from blank.svg on every call.
        /// </summary>
        private static SvgImage svg() { return SvgImage.FromStream(stream("blank.svg")); }

        private static System.IO.Stream stream(string name)
        {
            // GetManifestResourceStream returns null when no resource has that exact,
            // case-sensitive name.
            return Assembly.GetExecutingAssembly().GetManifestResourceStream("fvp3.Resources." + name);
        }

        /// <summary>
        /// The stream is left open, because Image.FromStream needs it for as long as the image is
        /// in use.
        /// </summary>
        internal static Image fvp3_icon_256 { get { return Image.FromStream(stream("fvp3-icon-256.png")); } }
        internal static Image loading_black_32 { get { return Image.FromStream(stream("loading-black-32.gif")); } }
        /// <summary>
        /// This property and every icons8 property below it return identical images.
        /// </summary>
        internal static SvgImage icons8_about { get { return svg(); } }
        internal static SvgImage icons8_buy { get { return svg(); } }
        internal static SvgImage icons8_cancel { get { return svg(); } }
        internal static SvgImage icons8_check_for_updates2 { get { return svg(); } }
        internal static SvgImage icons8_checked { get { return svg(); } }
        internal static SvgImage icons8_close_all_tabs { get { return svg(); } }
        internal static SvgImage icons8_convert { get { return svg(); } }
        internal static SvgImage icons8_delete { get { return svg(); } }
        internal static SvgImage icons8_exit { get { return svg(); } }
        internal static SvgImage icons8_help_white { get { return svg(); } }
        internal static SvgImage icons8_info { get { return svg(); } }
        internal static SvgImage icons8_new_window { get { return svg(); } }
        internal static SvgImage icons8_open { get { return svg(); } }
        internal static SvgImage icons8_preferences { get { return svg(); } }
        internal static SvgImage icons8_print { get { return svg(); } }
        internal static SvgImage icons8_refresh2 { get { return svg(); } }
        internal static SvgImage icons8_save { get { return svg(); } }
        internal static SvgImage icons8_save_as { get { return svg(); } }
        internal static SvgImage icons8_supported_file_types { get { return svg(); } }
        internal static SvgImage icons8_upgrade { get { return svg(); } }
        internal static SvgImage icons8_user_manual2 { get { return svg(); } }
        internal static SvgImage icons8_view { get { return svg(); } }
    }
}
