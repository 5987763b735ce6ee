/*
 * Typed accessors for named resource entries. Every property looks its entry up on each read
 * through ResourceManager with resourceCulture, so nothing is cached here. Images are cast to
 * Bitmap, and the report layout comes back as a string through GetString, which throws
 * InvalidOperationException if that entry is not a string.
 */
namespace EvveTia.Properties
{
    /// <summary>Resources the forms use that Resources.Designer.cs does not list (entries of Resources.resx).</summary>
    internal partial class Resources
    {
        /// <summary>
        /// GetObject returns null for a missing entry and the cast passes the null on, while an
        /// entry that is not a Bitmap makes the cast throw InvalidCastException.
        /// </summary>
        internal static System.Drawing.Bitmap AddComponent_6235 => (System.Drawing.Bitmap)ResourceManager.GetObject("AddComponent_6235", resourceCulture);
        internal static System.Drawing.Bitmap BestFit_16x16 => (System.Drawing.Bitmap)ResourceManager.GetObject("BestFit_16x16", resourceCulture);
        /// <summary>
        /// Each key string must match the resource entry name exactly, as here with its trailing 1.
        /// A mismatch only shows up at run time as a null image, not at compile time.
        /// </summary>
        internal static System.Drawing.Bitmap CodePreview_16x161 => (System.Drawing.Bitmap)ResourceManager.GetObject("CodePreview_16x161", resourceCulture);
        internal static System.Drawing.Bitmap CollectGarbage_4803 => (System.Drawing.Bitmap)ResourceManager.GetObject("CollectGarbage_4803", resourceCulture);
        internal static System.Drawing.Bitmap Edit_16x16 => (System.Drawing.Bitmap)ResourceManager.GetObject("Edit_16x16", resourceCulture);
        internal static System.Drawing.Bitmap Find_16x16 => (System.Drawing.Bitmap)ResourceManager.GetObject("Find_16x16", resourceCulture);
        internal static System.Drawing.Bitmap Symbol_AddVST => (System.Drawing.Bitmap)ResourceManager.GetObject("Symbol_AddVST", resourceCulture);
        internal static System.Drawing.Bitmap XmlFile => (System.Drawing.Bitmap)ResourceManager.GetObject("XmlFile", resourceCulture);
        internal static System.Drawing.Bitmap clean_16 => (System.Drawing.Bitmap)ResourceManager.GetObject("clean_16", resourceCulture);
        internal static System.Drawing.Bitmap delete_grid => (System.Drawing.Bitmap)ResourceManager.GetObject("delete_grid", resourceCulture);
        internal static System.Drawing.Bitmap film_add => (System.Drawing.Bitmap)ResourceManager.GetObject("film_add", resourceCulture);
        internal static System.Drawing.Bitmap full_viewer => (System.Drawing.Bitmap)ResourceManager.GetObject("full_viewer", resourceCulture);
        internal static System.Drawing.Bitmap listview => (System.Drawing.Bitmap)ResourceManager.GetObject("listview", resourceCulture);
        internal static System.Drawing.Bitmap save_16 => (System.Drawing.Bitmap)ResourceManager.GetObject("save_16", resourceCulture);

        /// <summary>Empty report layout the report-view designer starts from.</summary>
        internal static string TmpRpt => ResourceManager.GetString("TmpRpt", resourceCulture);
    }
}
