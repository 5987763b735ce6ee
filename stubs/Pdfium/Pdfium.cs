// Stand-in for Patagames Pdfium.Net (PDF loading, rendering, text and page splitting). Only the
// members fvp3 calls, done by PDFium through the served Docnet.Core package.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using Docnet.Core;
using Docnet.Core.Exceptions;
using Docnet.Core.Models;
using Patagames.Pdf.Enums;
using Docnet.Core.Readers;
using RenderFlags = Patagames.Pdf.Enums.RenderFlags;

namespace Patagames.Pdf
{
    public static class PdfCommon
    {
        /// <summary>
        /// Does nothing here and ignores the key; in Pdfium.Net, Initialize loads and sets up the
        /// PDFium library before any document can be opened.
        /// </summary>
        public static void Initialize(string licenseKey) { }
    }

    public struct FS_COLOR
    {
        public static readonly FS_COLOR White = new FS_COLOR { Color = Color.White };
        public Color Color;
    }
}

namespace Patagames.Pdf.Enums
{
    public enum PageRotate { Normal }
    public enum RenderFlags { FPDF_ANNOT = 1 }
    public enum SaveFlags { Incremental = 1 }
}

namespace Patagames.Pdf.Net.Exceptions
{
    public class InvalidPasswordException : Exception { }
    public class BadFormatException : Exception { }
}

namespace Patagames.Pdf.Net
{
    public class PdfBitmap : IDisposable
    {
        public Bitmap Image { get; }
        public PdfBitmap(int width, int height, bool alpha) { Image = new Bitmap(Math.Max(1, width), Math.Max(1, height), PixelFormat.Format32bppArgb); }

        public void FillRect(int x, int y, int width, int height, Patagames.Pdf.FS_COLOR color)
        {
            using (var g = Graphics.FromImage(Image)) using (var b = new SolidBrush(color.Color)) g.FillRectangle(b, x, y, width, height);
        }

        public void Dispose() { Image.Dispose(); }
    }

    public class PdfText
    {
        private readonly PdfPage page;
        internal PdfText(PdfPage page) { this.page = page; }

        public int CountChars { get { return GetText(0, int.MaxValue).Length; } }

        public string GetText(int start, int count)
        {
            string text;
            using (var reader = page.Document.Open(new PageDimensions(1.0)))
            using (var p = reader.GetPageReader(page.Index)) text = p.GetText() ?? "";
            start = Math.Min(start, text.Length);
            return text.Substring(start, Math.Min(count, text.Length - start));
        }
    }

    public class PdfPage
    {
        internal PdfPage(PdfDocument document, int index, double width, double height)
        {
            Document = document; Index = index; Width = width; Height = height;
            Text = new PdfText(this);
        }

        internal PdfDocument Document { get; }
        internal int Index { get; }
        /// <summary>Page size in points.</summary>
        public double Width { get; }
        public double Height { get; }
        public PdfText Text { get; }

        /// <summary>Draws the page scaled to width x height at (x, y) over the bitmap's content.</summary>
        public void Render(PdfBitmap bitmap, int x, int y, int width, int height, PageRotate rotate, RenderFlags flags)
        {
            // rotate and flags are ignored here, whereas Pdfium.Net uses them to turn the page
            // and, with FPDF_ANNOT, to draw annotations.
            using (var reader = Document.Open(new PageDimensions(width / Width)))
            using (var p = reader.GetPageReader(Index))
            {
                int w = p.GetPageWidth(), h = p.GetPageHeight();
                byte[] bgra = p.GetImage();
                using (var page = new Bitmap(w, h, PixelFormat.Format32bppArgb))
                {
                    var data = page.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
                    for (int row = 0; row < h; row++) Marshal.Copy(bgra, row * w * 4, data.Scan0 + row * data.Stride, w * 4);
                    page.UnlockBits(data);
                    using (var g = Graphics.FromImage(bitmap.Image)) g.DrawImage(page, x, y, width, height);
                }
            }
        }
    }

    public class PdfPageCollection : IEnumerable<PdfPage>
    {
        private readonly PdfDocument owner;
        internal readonly List<PdfPage> pages = new List<PdfPage>();
        internal PdfPageCollection(PdfDocument owner) { this.owner = owner; }

        public int Count { get { return pages.Count; } }
        public PdfPage this[int index] { get { return pages[index]; } }

        /// <summary>Takes the pages of a 1-based "first-last" range from the source document.</summary>
        public bool ImportPages(PdfDocument source, string range, int index)
        {
            // Pdfium.Net inserts the range's pages at index and keeps this document's own pages;
            // here index is ignored, the document becomes just the range, and a comma list such as
            // "1,3" makes int.Parse throw.
            string[] r = range.Split('-');
            owner.bytes = DocLib.Instance.Split(source.bytes, int.Parse(r[0]) - 1, int.Parse(r[r.Length - 1]) - 1);
            owner.ReadPages();
            return true;
        }

        public IEnumerator<PdfPage> GetEnumerator() { return pages.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class PdfDocument : IDisposable
    {
        internal byte[] bytes;
        private string password;

        private PdfDocument() { Pages = new PdfPageCollection(this); }

        public PdfPageCollection Pages { get; }
        public bool IsDisposed { get; private set; }

        public static PdfDocument Load(string path, object forms = null, string password = null)
        {
            var doc = new PdfDocument { bytes = File.ReadAllBytes(path), password = password };
            try
            {
                doc.ReadPages();
            }
            catch (DocnetException ex)
            {
                if (ex.Message.IndexOf("password", StringComparison.OrdinalIgnoreCase) >= 0) throw new Exceptions.InvalidPasswordException();
                throw new Exceptions.BadFormatException();
            }
            return doc;
        }

        public static PdfDocument CreateNew() { return new PdfDocument(); }

        internal IDocReader Open(PageDimensions dimensions)
        {
            return password == null ? DocLib.Instance.GetDocReader(bytes, dimensions) : DocLib.Instance.GetDocReader(bytes, password, dimensions);
        }

        internal void ReadPages()
        {
            Pages.pages.Clear();
            using (var reader = Open(new PageDimensions(1.0)))
            {
                for (int i = 0; i < reader.GetPageCount(); i++)
                {
                    using (var p = reader.GetPageReader(i)) Pages.pages.Add(new PdfPage(this, i, p.GetPageWidth(), p.GetPageHeight()));
                }
            }
        }

        public bool Save(string path, SaveFlags flags, int version)
        {
            // flags and version are ignored here, and the stored bytes are written as they are.
            File.WriteAllBytes(path, bytes);
            return true;
        }

        public void Dispose() { IsDisposed = true; }
    }
}
