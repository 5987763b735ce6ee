using System.Drawing;

namespace Max.Desktop.Properties
{
    /// <summary>Toolbar images of the main window; the originals are missing, so each is a blank 48x48 placeholder.</summary>
    internal static class Resources
    {
        internal static Bitmap download_resume_48px => new Bitmap(48, 48);
        internal static Bitmap administrative_tools_48px => new Bitmap(48, 48);
        internal static Bitmap mark_view_as_hidden_48px => new Bitmap(48, 48);
        internal static Bitmap export_48px => new Bitmap(48, 48);
        internal static Bitmap private_48px => new Bitmap(48, 48);
    }
}
