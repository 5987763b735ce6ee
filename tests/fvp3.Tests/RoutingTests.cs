/*
 * Tests that MainForm sends each file type to its viewer, that drag-and-drop opens only the first
 * dropped file, and that viewers refuse damaged files. MakeFile writes a small sample of each type
 * into a fresh folder, named "sample" plus the extension. ShownText gathers the text a viewer
 * displays so a test can look for the sample's content. The routing tests switch the licence state
 * to Trial so identified files reach their viewers, and set it back to Expired in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using fvp3.Data;
using fvp3.Forms;
using fvp3.Helper;
using Xunit;

namespace fvp3.Tests
{
    public class RoutingTests
    {
        /// <summary>A small valid file of the type the extension names.</summary>
        internal static string MakeFile(string extension)
        {
            // A new folder per call keeps the fixed name "sample" from clashing between calls.
            string path = Path.Combine(BatchTests.NewFolder(), "sample" + extension);
            switch (extension)
            {
                // The PDF is built elsewhere in the temp folder and copied into place under the
                // sample name.
                case ".pdf": File.Copy(PdfTests.MakePdf(), path); break;
                case ".docx": DocumentContentHelper.WriteDocx(path, "hello word"); break;
                case ".csv":
                // Both types get the same rows, a header item/qty and one row pen/3; the routing
                // test looks for pen.
                case ".xlsx": DocumentContentHelper.WriteRows(path, new List<string[]> { new[] { "item", "qty" }, new[] { "pen", "3" } }); break;
                case ".png": using (var b = new Bitmap(4, 4)) b.Save(path); break;
                // Headers end with CRLF, and a blank line separates them from the body text.
                case ".eml": File.WriteAllText(path, "From: a@example.com\r\nTo: b@example.com\r\nSubject: Hi\r\nContent-Type: text/plain\r\n\r\nhello mail\r\n"); break;
                case ".msg":
                    // Each entry is split after its fourth character. The first four characters go
                    // into the stream name before the 001F suffix, and the text after "=" is
                    // written as UTF-16 bytes, with their byte count as the write length.
                    using (var msg = OpenMcdf.RootStorage.Create(path, OpenMcdf.Version.V3, OpenMcdf.StorageModeFlags.None))
                        foreach (var p in new[] { "001A=IPM.Note", "0037=Hi", "1000=hello mail", "0C1F=a@example.com" })
                            using (var s = msg.CreateStream("__substg1.0_" + p.Substring(0, 4) + "001F")) s.Write(Encoding.Unicode.GetBytes(p.Substring(5)), 0, Encoding.Unicode.GetByteCount(p.Substring(5)));
                    break;
                // The ampersand is written as an entity so the routing test can expect the decoded
                // hello&web.
                case ".html": File.WriteAllText(path, "<html><head><style>p{}</style></head><body><p>hello&amp;web</p></body></html>"); break;
                case ".zip":
                case ".pages":
                    // Both types get one entry holding a 4×4 JPEG. A .zip names it inner.txt for
                    // the archive listing; a .pages puts it at the QuickLook thumbnail path, so it
                    // opens in the image viewer.
                    using (var zip = ZipFile.Open(path, ZipArchiveMode.Create))
                    using (var s = zip.CreateEntry(extension == ".zip" ? "inner.txt" : "QuickLook/Thumbnail.jpg").Open())
                    using (var b = new Bitmap(4, 4)) b.Save(s, System.Drawing.Imaging.ImageFormat.Jpeg);
                    break;
                case ".wav":
                    var w = new BinaryWriter(File.Create(path));
                    // The RIFF size is 36 header bytes after the size field plus the 1600 data
                    // bytes.
                    w.Write(Encoding.ASCII.GetBytes("RIFF")); w.Write(36 + 1600); w.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
                    // A 16-byte format chunk: format 1 (PCM), one channel, 8000 samples per
                    // second, 16000 bytes per second (8000 × 2), 2-byte blocks and 16 bits per
                    // sample.
                    w.Write(16); w.Write((short)1); w.Write((short)1); w.Write(8000); w.Write(16000); w.Write((short)2); w.Write((short)16);
                    // 1600 zero bytes make 800 silent 16-bit samples, a tenth of a second at 8000
                    // Hz.
                    w.Write(Encoding.ASCII.GetBytes("data")); w.Write(1600); w.Write(new byte[1600]);
                    w.Close();
                    break;
                case ".fvp": BatchOptionsHelper.SaveOptions(BatchOptionsHelper.GetDefaultBatchOptions(), path); break;
                // Every other extension, such as .txt, .cs, .zzz, .pptx, .mpp and .vssx, gets this
                // text, which holds both "hello text" and "class C".
                default: File.WriteAllText(path, "hello text class C {}"); break;
            }
            return path;
        }

        /// <summary>Every text the viewer shows: text boxes, list rows and grid cells.</summary>
        internal static string ShownText(Control c)
        {
            // Only text boxes add their own Text, and ListView item texts and DataGridView cell
            // values are added with a trailing space. Each child is then searched the same way, so
            // labels and other controls add nothing of their own.
            var sb = new StringBuilder(c is TextBoxBase ? c.Text : "");
            if (c is ListView) foreach (ListViewItem i in ((ListView)c).Items) sb.Append(i.Text).Append(' ');
            if (c is DataGridView) foreach (DataGridViewRow r in ((DataGridView)c).Rows) foreach (DataGridViewCell cell in r.Cells) sb.Append(cell.Value).Append(' ');
            foreach (Control child in c.Controls) sb.Append(ShownText(child));
            return sb.ToString();
        }

        [Theory]
        [InlineData(".pdf", typeof(PdfiumForm), "")]
        [InlineData(".pages", typeof(ImageForm), "")]
        [InlineData(".txt", typeof(RichEditForm), "hello text")]
        [InlineData(".docx", typeof(RichEditForm), "hello word")]
        [InlineData(".csv", typeof(SpreadsheetForm), "pen")]
        [InlineData(".xlsx", typeof(SpreadsheetForm), "pen")]
        [InlineData(".png", typeof(ImageForm), "")]
        [InlineData(".cs", typeof(SourceCodeForm), "class C")]
        [InlineData(".wav", typeof(AVForm2), "Audio")]
        [InlineData(".eml", typeof(EmailForm), "Subject: Hi")]
        [InlineData(".msg", typeof(EmailForm), "hello mail")]
        [InlineData(".zip", typeof(ArchiveForm), "inner.txt")]
        [InlineData(".html", typeof(WebForm), "hello&web")]
        [InlineData(".mpp", typeof(MsProjectForm), "")]
        [InlineData(".vssx", typeof(VisioStencilsForm), "")]
        [InlineData(".zzz", typeof(UnknownFileForm), "")]
        [InlineData(".pptx", typeof(UnknownFileForm), "")]
        [InlineData(".fvp", typeof(BatchOptionsForm), "")]
        public void OpenFile_RoutesEachTypeToItsViewer(string extension, Type expected, string shown)
        {
            MainFormTests.UseDefaults();
            Globals.RichEditHasLoaded = true;
            // Trial lets identified types reach their viewers; under Expired they would go to
            // RegisterToViewForm.
            Globals.LicenseStateFvp = LicenseState.Trial;
            try
            {
                using (var form = new MainForm())
                {
                    form.DoOpenFile(MakeFile(extension));
                    var viewer = Assert.Single(form.MdiChildren);
                    Assert.IsType(expected, viewer);
                    // Rows with an empty expected string only check the viewer type, since every
                    // string contains the empty string.
                    Assert.Contains(shown, ShownText(viewer));
                }
            }
            finally
            {
                Globals.LicenseStateFvp = LicenseState.Expired;
            }
        }

        [Fact]
        public void DragAndDrop_OpensTheFirstFileAndRemembersIt()
        {
            MainFormTests.UseDefaults();
            Globals.LicenseStateFvp = LicenseState.Trial;
            string first = MakeFile(".cs"), second = MakeFile(".zip");
            try
            {
                using (var form = new MainForm())
                {
                    // Two files are dropped. The handler is private, so it is called by reflection
                    // with the form as sender.
                    var drop = new DragEventArgs(new DataObject(DataFormats.FileDrop, new[] { first, second }), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
                    typeof(MainForm).GetMethod("MainForm_DragDrop", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(form, new object[] { form, drop });
                    // Only the first file, the .cs, opens; the zip is not opened.
                    Assert.IsType<SourceCodeForm>(Assert.Single(form.MdiChildren));
                    // The opened file heads the recent-documents list.
                    Assert.Equal(first, RecentDocumentsHelper.GetRecentDocuments()[0]);
                }
            }
            finally
            {
                Globals.LicenseStateFvp = LicenseState.Expired;
            }
        }

        [Theory]
        [InlineData(".eml")]
        [InlineData(".msg")]
        [InlineData(".zip")]
        [InlineData(".wav")]
        [InlineData(".xlsx")]
        public void BrokenFile_IsNotOpenedByItsViewer(string extension)
        {
            MainFormTests.UseDefaults();
            string path = Path.Combine(BatchTests.NewFolder(), "broken" + extension);
            // The four bytes 0 to 3 are not a valid file of any of these types.
            File.WriteAllBytes(path, new byte[] { 0, 1, 2, 3 });
            // EmailForm serves both .eml and .msg.
            var viewers = new Dictionary<string, FileViewerForm> { { ".eml", new EmailForm(null) }, { ".msg", new EmailForm(null) }, { ".zip", new ArchiveForm() }, { ".wav", new AVForm2() }, { ".xlsx", new SpreadsheetForm() } };
            using (var viewer = viewers[extension])
            {
                // FileType.GetFileType takes the extension with its leading dot.
                Assert.Equal(FileOpenResult.False, viewer.OpenFile(path, FileType.GetFileType(extension)));
            }
        }

        [Fact]
        public void WordDocument_IsShownReadOnly()
        {
            MainFormTests.UseDefaults();
            using (var form = new RichEditForm())
            {
                form.OpenFile(MakeFile(".docx"), FileType.docx);
                // A Word document opens read-only and is not marked modified by loading.
                Assert.True(form.GetRichEditControl().ReadOnly);
                Assert.False(form.IsModified());
            }
        }
    }
}
