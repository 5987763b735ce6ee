/*
 * Tests of the PDF viewer and its helper, using a minimal PDF written by hand. MakePdf builds the
 * objects in memory and records each one's byte offset as it appends it. It then writes the
 * cross-reference table and trailer from those offsets. The other tests here and
 * RoutingTests.MakeFile reuse it.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;
using fvp3.Data;
using fvp3.Forms;
using fvp3.Helper;
using Xunit;

namespace fvp3.Tests
{
    public class PdfTests
    {
        /// <summary>A one-page PDF saying "Hello PDF".</summary>
        internal static string MakePdf()
        {
            // Text operators that draw "Hello PDF" in the font referenced as F1.
            string content = "BT /F1 18 Tf 20 50 Td (Hello PDF) Tj ET";
            var objects = new[]
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 200 100] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                "<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"
            };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Length; i++)
            {
                // Each offset is taken before its object is appended; the first is 9, the length
                // of the "%PDF-1.4\n" header. Builder length equals byte count because everything
                // is ASCII.
                offsets.Add(pdf.Length);
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
            }
            int xref = pdf.Length;
            // Six entries, the free entry 0 and then objects 1 to 5, matching /Size 6 in the
            // trailer.
            pdf.Append("xref\n0 6\n0000000000 65535 f \n");
            // Each offset is padded to ten digits, so 9 becomes 0000000009, which gives the
            // fixed-width rows the table needs.
            foreach (int o in offsets) pdf.Append(o.ToString("D10")).Append(" 00000 n \n");
            // startxref holds the position where the xref keyword begins, recorded before the
            // table was written.
            pdf.Append("trailer\n<< /Size 6 /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".pdf");
            File.WriteAllText(path, pdf.ToString(), Encoding.ASCII);
            return path;
        }

        [Fact]
        public void PdfViewer_ShowsThePages()
        {
            MainFormTests.UseDefaults();
            string path = MakePdf();
            using (var form = new PdfiumForm())
            {
                // OpenFile takes the file type from its second argument.
                Assert.Equal(FileOpenResult.True, form.OpenFile(path, FileType.pdf));
            }
            var helper = new PdfiumHelper();
            Assert.Equal(PdfiumHelper.PdfResult.OK, helper.LoadDocument(path));
            Assert.Equal(1, helper.GetPageCount());
            string text = Path.GetTempFileName();
            PdfiumHelper.SaveAsTextFile(helper.GetPdfDocument(), text);
            // The extracted text is exactly the one string drawn on the page.
            Assert.Equal("Hello PDF", File.ReadAllText(text));
        }

        [Fact]
        public void NotAPdf_IsRejected()
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "plain text");
            // Plain text gives InvalidPdfFile rather than an exception.
            Assert.Equal(PdfiumHelper.PdfResult.InvalidPdfFile, new PdfiumHelper().LoadDocument(path));
        }

        [Fact]
        public void Presentation_NeedsAConverterSoIsNotOpened()
        {
            MainFormTests.UseDefaults();
            using (var form = new PdfiumForm())
            {
                // The presentation type is refused even though the file is a valid PDF.
                Assert.Equal(FileOpenResult.False, form.OpenFile(MakePdf(), FileType.pptx));
            }
        }
    }
}
