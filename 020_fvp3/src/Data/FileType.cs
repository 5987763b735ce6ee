/*
 * Keeps a fixed, process-wide registry of known file types. Each static field below constructs one
 * FileType, and the private constructor appends it to the list and gives it the next index as its
 * Id. Lookups go by id, by extension or by category. An unknown id or extension maps to the
 * unknown entry rather than to null, so callers never need a null check.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace fvp3.Data
{
    /// <summary>
    /// The registry of file types the viewer knows: each has an id, an extension and a category.
    /// </summary>
    public class FileType
    {
        /// <summary>
        /// Must stay declared before the instance fields, because static initializers run in
        /// textual order and each constructor adds to this list.
        /// </summary>
        private static readonly List<FileType> all = new List<FileType>();

        public int Id { get; private set; }
        public string Extension { get; private set; }
        public FileTypeCategory Category { get; private set; }

        private FileType(string extension, FileTypeCategory category)
        {
            // Ids follow field order: unknown is 0, custom_source_html 1, pdf 2, diz 3, txt 17.
            // Batch presets store these ids as plain numbers, so inserting or reordering fields
            // changes what saved presets refer to. New types belong at the end.
            Id = all.Count;
            Extension = extension;
            Category = category;
            all.Add(this);
        }

        /// <summary>
        /// The unknown entry therefore prints as an empty string.
        /// </summary>
        public override string ToString() { return Extension; }

        /// <summary>
        /// Registered first, so its Id is 0. Every failed lookup returns this same instance, so
        /// callers can compare against it by reference.
        /// </summary>
        public static readonly FileType unknown = new FileType("", FileTypeCategory.Unknown);
        /// <summary>
        /// Shares "html" with the Web entry below, but the extension lookup skips Custom entries.
        /// This entry is reachable only by its id, 1, or by its category.
        /// </summary>
        public static readonly FileType custom_source_html = new FileType("html", FileTypeCategory.Custom);
        public static readonly FileType pdf = new FileType("pdf", FileTypeCategory.Pdf);
        public static readonly FileType diz = new FileType("diz", FileTypeCategory.Text);
        public static readonly FileType doc = new FileType("doc", FileTypeCategory.Text);
        public static readonly FileType docm = new FileType("docm", FileTypeCategory.Text);
        public static readonly FileType docx = new FileType("docx", FileTypeCategory.Text);
        public static readonly FileType dot = new FileType("dot", FileTypeCategory.Text);
        public static readonly FileType dotm = new FileType("dotm", FileTypeCategory.Text);
        public static readonly FileType dotx = new FileType("dotx", FileTypeCategory.Text);
        public static readonly FileType epub = new FileType("epub", FileTypeCategory.Text);
        public static readonly FileType mht = new FileType("mht", FileTypeCategory.Text);
        public static readonly FileType mhtml = new FileType("mhtml", FileTypeCategory.Text);
        public static readonly FileType odt = new FileType("odt", FileTypeCategory.Text);
        public static readonly FileType ott = new FileType("ott", FileTypeCategory.Text);
        public static readonly FileType pages = new FileType("pages", FileTypeCategory.Text);
        public static readonly FileType rtf = new FileType("rtf", FileTypeCategory.Text);
        public static readonly FileType txt = new FileType("txt", FileTypeCategory.Text);
        public static readonly FileType wps = new FileType("wps", FileTypeCategory.Text);
        public static readonly FileType html = new FileType("html", FileTypeCategory.Web);
        public static readonly FileType csv = new FileType("csv", FileTypeCategory.Spreadsheet);
        public static readonly FileType xls = new FileType("xls", FileTypeCategory.Spreadsheet);
        public static readonly FileType xlsm = new FileType("xlsm", FileTypeCategory.Spreadsheet);
        public static readonly FileType xlsx = new FileType("xlsx", FileTypeCategory.Spreadsheet);
        public static readonly FileType xlt = new FileType("xlt", FileTypeCategory.Spreadsheet);
        public static readonly FileType xltm = new FileType("xltm", FileTypeCategory.Spreadsheet);
        public static readonly FileType xltx = new FileType("xltx", FileTypeCategory.Spreadsheet);
        public static readonly FileType key = new FileType("key", FileTypeCategory.Presentation);
        public static readonly FileType odp = new FileType("odp", FileTypeCategory.Presentation);
        public static readonly FileType pot = new FileType("pot", FileTypeCategory.Presentation);
        public static readonly FileType pps = new FileType("pps", FileTypeCategory.Presentation);
        public static readonly FileType ppsx = new FileType("ppsx", FileTypeCategory.Presentation);
        public static readonly FileType ppt = new FileType("ppt", FileTypeCategory.Presentation);
        public static readonly FileType pptx = new FileType("pptx", FileTypeCategory.Presentation);
        public static readonly FileType vdw = new FileType("vdw", FileTypeCategory.Visio);
        public static readonly FileType vdx = new FileType("vdx", FileTypeCategory.Visio);
        public static readonly FileType vsd = new FileType("vsd", FileTypeCategory.Visio);
        public static readonly FileType vsdm = new FileType("vsdm", FileTypeCategory.Visio);
        public static readonly FileType vsdx = new FileType("vsdx", FileTypeCategory.Visio);
        public static readonly FileType vss = new FileType("vss", FileTypeCategory.Visio);
        public static readonly FileType vssx = new FileType("vssx", FileTypeCategory.Visio);
        public static readonly FileType vst = new FileType("vst", FileTypeCategory.Visio);
        public static readonly FileType vstm = new FileType("vstm", FileTypeCategory.Visio);
        public static readonly FileType vstx = new FileType("vstx", FileTypeCategory.Visio);
        public static readonly FileType vtx = new FileType("vtx", FileTypeCategory.Visio);
        public static readonly FileType m4a = new FileType("m4a", FileTypeCategory.Audio);
        public static readonly FileType mp3 = new FileType("mp3", FileTypeCategory.Audio);
        public static readonly FileType ogg = new FileType("ogg", FileTypeCategory.Audio);
        public static readonly FileType wav = new FileType("wav", FileTypeCategory.Audio);
        public static readonly FileType avi = new FileType("avi", FileTypeCategory.Video);
        public static readonly FileType mov = new FileType("mov", FileTypeCategory.Video);
        public static readonly FileType mp4 = new FileType("mp4", FileTypeCategory.Video);
        public static readonly FileType wmv = new FileType("wmv", FileTypeCategory.Video);
        public static readonly FileType bmp = new FileType("bmp", FileTypeCategory.Image);
        public static readonly FileType jpg = new FileType("jpg", FileTypeCategory.Image);
        public static readonly FileType pct = new FileType("pct", FileTypeCategory.Image);
        public static readonly FileType pic = new FileType("pic", FileTypeCategory.Image);
        public static readonly FileType pict = new FileType("pict", FileTypeCategory.Image);
        public static readonly FileType png = new FileType("png", FileTypeCategory.Image);
        public static readonly FileType tiff = new FileType("tiff", FileTypeCategory.Image);
        public static readonly FileType arw = new FileType("arw", FileTypeCategory.CameraRaw);
        public static readonly FileType cr2 = new FileType("cr2", FileTypeCategory.CameraRaw);
        public static readonly FileType dng = new FileType("dng", FileTypeCategory.CameraRaw);
        public static readonly FileType nrw = new FileType("nrw", FileTypeCategory.CameraRaw);
        public static readonly FileType dat = new FileType("dat", FileTypeCategory.Email);
        public static readonly FileType eml = new FileType("eml", FileTypeCategory.Email);
        public static readonly FileType msg = new FileType("msg", FileTypeCategory.Email);
        public static readonly FileType mpp = new FileType("mpp", FileTypeCategory.MsProject);
        public static readonly FileType mpt = new FileType("mpt", FileTypeCategory.MsProject);
        public static readonly FileType zip = new FileType("zip", FileTypeCategory.Archive);
        public static readonly FileType _7z = new FileType("7z", FileTypeCategory.Archive);
        public static readonly FileType cs = new FileType("cs", FileTypeCategory.Source);

        public static FileType GetFileType(int id)
        {
            // Negative or too-large ids give unknown instead of throwing.
            return id >= 0 && id < all.Count ? all[id] : unknown;
        }

        /// <summary>By extension (with or without dot, any case); unknown when none fits.</summary>
        public static FileType GetFileType(string extension)
        {
            if (string.IsNullOrEmpty(extension)) return unknown;
            // Leading dots are removed and case is folded, so ".PDF", "..pdf" and "pdf" all find
            // pdf. Only exact extensions match, so "jpeg" or "tif" give unknown.
            string ext = extension.TrimStart('.').ToLowerInvariant();
            // The first match in registration order wins, which matters only for "html": the
            // Custom entry is skipped and html (Web) is returned. A bare "." trims to "" and finds
            // the unknown entry itself.
            return all.FirstOrDefault(f => f.Extension == ext && f.Category != FileTypeCategory.Custom) ?? unknown;
        }

        public static List<FileType> GetFileTypes(FileTypeCategory category)
        {
            // Builds a new list in registration order on each call; for example, Audio gives m4a,
            // mp3, ogg, wav. A category with no entries gives an empty list.
            return all.Where(f => f.Category == category).ToList();
        }
    }
}
