/*
 * Supplies one viewer window per kind of file, each overriding LoadContent to read the open file
 * with a library, place the result in the shared content panel and return false when it cannot
 * show the file. The PDF viewer first turns Apple packages, presentations and diagrams into a PDF
 * in the temp cache, then renders up to 50 pages as pictures. The other viewers show a picture, an
 * editable or read-only document or spreadsheet, plain text, an e-mail's headers and body, web
 * page text, zip entries, stencil pictures or media tags. The document and spreadsheet viewers
 * report back through the open callback after loading.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraRichEdit;
using DevExpress.XtraSpreadsheet;
using fvp3.Data;

namespace fvp3.Forms
{
    /// <summary>
    /// Shows the pages of a PDF (or of the PDF preview inside an Apple .pages/.key file, or of a PDF
    /// taken out of a DICOM file) one under another. Presentations and diagrams are first converted
    /// to PDF by their libraries; where that fails they are not opened here.
    /// </summary>
    public class PdfiumForm : FileViewerForm
    {
        /// <summary>
        /// A 120-page document shows only its first 50 pages.
        /// </summary>
        public const int MaxPages = 50;

        public string DicomEncapsulatedPdfPath { get; set; }

        protected override bool LoadContent()
        {
            string pdfPath = currentFilePath;
            // A PDF already taken out of a DICOM file takes precedence over the file type.
            if (!string.IsNullOrEmpty(DicomEncapsulatedPdfPath))
            {
                pdfPath = DicomEncapsulatedPdfPath;
            }
            else if (currentFileType == FileType.pages || currentFileType == FileType.key)
            {
                // A fresh GUID name for each open keeps two previews from sharing a temp file.
                pdfPath = Util.FileUtils.GetTempCacheFilePath(Guid.NewGuid() + ".pdf");
                if (!Helper.AppleQuickLookHelper.WriteQuickLookPreviewFile(Helper.QuickLookType.Pdf, currentFilePath, pdfPath)) return false;
            }
            else if (currentFileType.Category == FileTypeCategory.Presentation || currentFileType.Category == FileTypeCategory.Visio)
            {
                // converted to PDF by the presentation or diagram library first
                pdfPath = Util.FileUtils.GetTempCacheFilePath(Guid.NewGuid() + ".pdf");
                var args = new object[] { pdfPath, currentFileType };
                // The cast gives both task types the common LoadTask type so the conditional has
                // one type; the task receives pdfPath in args as the PDF's destination, and a
                // false Execute result stops the load.
                if (!(currentFileType.Category == FileTypeCategory.Visio ? (fvp3.Task.LoadTask)new fvp3.Task.VisioLoadTask(currentFilePath, args) : new fvp3.Task.PresentationLoadTask(currentFilePath, args)).Execute()) return false;
            }
            else if (currentFileType.Category != FileTypeCategory.Pdf)
            {
                return false;
            }

            var helper = new Helper.PdfiumHelper();
            // Any result other than OK leaves the viewer empty and reports false.
            if (helper.LoadDocument(pdfPath) != Helper.PdfiumHelper.PdfResult.OK) return false;
            var pages = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false };
            var doc = helper.GetPdfDocument();
            // Stops at the page count or at MaxPages, whichever comes first.
            for (int i = 0; i < doc.Pages.Count && i < MaxPages; i++)
            {
                pages.Controls.Add(new PictureBox { Image = RenderPage(doc.Pages[i]), SizeMode = PictureBoxSizeMode.AutoSize });
            }
            contentPanel.Controls.Add(pages);
            return true;
        }

        /// <summary>The page at 96 DPI on white.</summary>
        public static Image RenderPage(Patagames.Pdf.Net.PdfPage page)
        {
            // PDF sizes are in points, 72 to the inch; scaling by 96/72 gives screen pixels, so a
            // 612 by 792 point Letter page becomes 816 by 1056.
            int w = (int)Math.Round(page.Width * 96 / 72), h = (int)Math.Round(page.Height * 96 / 72);
            var bitmap = new Patagames.Pdf.Net.PdfBitmap(w, h, true);
            // Filled white first so areas the page leaves unpainted come out white.
            bitmap.FillRect(0, 0, w, h, Patagames.Pdf.FS_COLOR.White);
            // FPDF_ANNOT also draws the page's annotations.
            page.Render(bitmap, 0, 0, w, h, Patagames.Pdf.Enums.PageRotate.Normal, Patagames.Pdf.Enums.RenderFlags.FPDF_ANNOT);
            return bitmap.Image;
        }
    }

    /// <summary>The older PDF viewer window.</summary>
    public class PdfForm : FileViewerForm { }

    /// <summary>Shows a picture scaled to the window.</summary>
    public class ImageForm : FileViewerForm
    {
        public int ParentFormWidth { get; set; }
        public int ParentFormHeight { get; set; }
        public bool TempDicomEncapsulatedPdfSaved { get; private set; }
        public string TempDicomPdfSavePath { get; private set; }

        protected override bool LoadContent()
        {
            try
            {
                Image image;
                string imagePath = currentFilePath;
                if (currentFileType == FileType.pages || currentFileType == FileType.key)
                {
                    // the Quick Look thumbnail inside the package
                    imagePath = Util.FileUtils.GetTempCacheFilePath(Guid.NewGuid() + ".jpg");
                    if (!Helper.AppleQuickLookHelper.WriteQuickLookPreviewFile(Helper.QuickLookType.Jpeg, currentFilePath, imagePath)) return false;
                }
                // Copying into a new Bitmap detaches the image from the stream, which GDI+
                // otherwise needs open for as long as an image from FromStream lives; the file can
                // then be closed at once.
                using (var fs = File.OpenRead(imagePath)) image = new Bitmap(Image.FromStream(fs));
                contentPanel.Controls.Add(new PictureBox { Image = image, Dock = DockStyle.Fill, SizeMode = PictureBoxSizeMode.Zoom });
                return true;
            }
            catch (Exception)
            {
                // Any failure, such as an unreadable or non-image file, is reported as false.
                return false;
            }
        }
    }

    /// <summary>Word-processing documents in the rich-text editor; reports back through the open callback.</summary>
    public class RichEditForm : FileViewerForm
    {
        private readonly RichEditControl richEditControl = new RichEditControl { Dock = DockStyle.Fill };
        public bool documentSaveInProgress;

        public RichEditForm()
        {
            contentPanel.Controls.Add(richEditControl);
        }

        public RichEditControl GetRichEditControl() { return richEditControl; }

        protected override bool LoadContent()
        {
            // Loaded by the control first; for WordprocessingML files the text from ReadDocxText
            // then replaces what it shows.
            richEditControl.LoadDocument(currentFilePath);
            if (Helper.DocumentContentHelper.IsWordprocessingML(currentFilePath))
            {
                // shown read-only: the editor stand-in saves only plain text and RTF
                richEditControl.Text = Helper.DocumentContentHelper.ReadDocxText(currentFilePath);
                richEditControl.ReadOnly = true;
                // Cleared after Text is set, so IsModified does not report the replacement as an
                // edit.
                richEditControl.Modified = false;
            }
            // Reached only once loading has not thrown; the null-conditional skips it when no
            // callbacks were set.
            fileOpenedCallbacks?.FileOpenedCallback(this, currentFilePath, currentFileType, false);
            return true;
        }

        public void SaveButtonStateUpdated(bool enabled) { }

        public bool DoSave()
        {
            // Writes back over the opened file.
            richEditControl.SaveDocument(currentFilePath);
            return true;
        }

        public void DoSaveAs() { richEditControl.SaveDocumentAs(); }

        public override bool IsModified() { return richEditControl.Modified; }
    }

    /// <summary>Spreadsheets in the spreadsheet control; reports back through the open callback.</summary>
    public class SpreadsheetForm : FileViewerForm
    {
        private readonly SpreadsheetControl spreadsheetControl = new SpreadsheetControl { Dock = DockStyle.Fill };
        public bool documentSaveInProgress;

        public SpreadsheetForm()
        {
            contentPanel.Controls.Add(spreadsheetControl);
        }

        public SpreadsheetControl GetSpreadsheetControl() { return spreadsheetControl; }

        protected override bool LoadContent()
        {
            spreadsheetControl.LoadDocument(currentFilePath);
            // Comma-separated files are left to the control's own loader; every other extension is
            // also read row by row and then locked.
            if (!Path.GetExtension(currentFilePath).Equals(".csv", StringComparison.OrdinalIgnoreCase))
            {
                try
                {
                    foreach (string[] row in Helper.DocumentContentHelper.ReadRows(currentFilePath))
                    {
                        while (spreadsheetControl.ColumnCount < row.Length) spreadsheetControl.Columns.Add("c" + spreadsheetControl.ColumnCount, "");
                        spreadsheetControl.Rows.Add(row);
                    }
                }
                catch (Exception)
                {
                    // Any read failure rejects the file, leaving the rows added so far in the
                    // grid.
                    return false;
                }
                // shown read-only: the grid stand-in saves only comma-separated text
                spreadsheetControl.ReadOnly = true;
            }
            fileOpenedCallbacks?.FileOpenedCallback(this, currentFilePath, currentFileType, false);
            return true;
        }

        public void SaveButtonStateUpdated(bool enabled) { }

        public bool DoSave()
        {
            spreadsheetControl.SaveDocument(currentFilePath);
            return true;
        }

        public void DoSaveAs() { spreadsheetControl.SaveDocumentAs(); }
    }

    /// <summary>Shows the file as plain text.</summary>
    public class SourceCodeForm : FileViewerForm
    {
        protected override bool LoadContent()
        {
            // File.ReadAllText takes the encoding from a byte-order mark and otherwise reads
            // UTF-8.
            contentPanel.Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 9f), Text = File.ReadAllText(currentFilePath) });
            return true;
        }
    }

    /// <summary>
    /// E-mail messages (MIME, read by MimeKit; Outlook .msg, read by MsgReader): the headers, then the
    /// text body.
    /// </summary>
    public class EmailForm : FileViewerForm
    {
        public EmailForm(IHomeOperations homeOperations) { }

        protected override bool LoadContent()
        {
            try
            {
                // Outlook .msg files go to MsgReader; everything else is parsed as MIME.
                if (currentFileType == FileType.msg) return LoadMsg();
                var m = MimeKit.MimeMessage.Load(currentFilePath);
                // A file with no headers at all is taken as not a message.
                if (m.Headers.Count == 0) return false;
                ShowMessage(m.From, m.To, m.Date, m.Subject, m.TextBody, m.HtmlBody);
                return true;
            }
            catch (FormatException)
            {
                // Only FormatException, which MimeKit throws on input it cannot parse, is caught
                // here.
                return false;
            }
        }

        private bool LoadMsg()
        {
            try
            {
                using (var m = new MsgReader.Outlook.Storage.Message(currentFilePath, FileAccess.Read))
                {
                    ShowMessage(m.GetEmailSender(false, false), m.GetEmailRecipients(MsgReader.Outlook.RecipientType.To, false, false), m.SentOn, m.Subject, m.BodyText, m.BodyHtml);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private void ShowMessage(object from, object to, object date, string subject, string textBody, string htmlBody)
        {
            // The body is the text part if any, else the HTML part turned into text, else empty.
            // Line ends are first made LF and then CRLF, so mixed endings become CRLF without
            // doubling: a\r\nb\nc becomes a\r\nb\r\nc, which the TextBox shows as three lines.
            ShowText("From: " + from + "\r\nTo: " + to + "\r\nDate: " + date + "\r\nSubject: " + subject + "\r\n\r\n"
                + (textBody ?? (htmlBody == null ? "" : WebForm.HtmlToText(htmlBody))).Replace("\r\n", "\n").Replace("\n", "\r\n"));
        }
    }

    /// <summary>Web pages: their text, read by HtmlAgilityPack.</summary>
    public class WebForm : FileViewerForm
    {
        public WebForm(IHomeOperations homeOperations) { }

        public static string HtmlToText(string html)
        {
            var doc = new HtmlAgilityPack.HtmlDocument();
            doc.LoadHtml(html);
            // ToList collects the script and style nodes before any is removed, so removal does
            // not alter the sequence being walked; their contents would otherwise show up in
            // InnerText.
            foreach (var n in doc.DocumentNode.Descendants().Where(n => n.Name == "script" || n.Name == "style").ToList()) n.Remove();
            // DeEntitize turns references such as &amp; back into characters.
            return HtmlAgilityPack.HtmlEntity.DeEntitize(doc.DocumentNode.InnerText).Trim();
        }

        protected override bool LoadContent()
        {
            ShowText(HtmlToText(File.ReadAllText(currentFilePath)));
            return true;
        }
    }

    /// <summary>Zip archives: the entries with their sizes and dates.</summary>
    public class ArchiveForm : FileViewerForm
    {
        protected override bool LoadContent()
        {
            try
            {
                var list = new ListView { View = View.Details, Dock = DockStyle.Fill, FullRowSelect = true };
                list.Columns.Add("Name", 300);
                list.Columns.Add("Size", 100);
                list.Columns.Add("Modified", 160);
                using (var zip = System.IO.Compression.ZipFile.OpenRead(currentFilePath))
                {
                    // The size uses the current culture's digit grouping: 1234567 shows as
                    // 1,234,567 where a comma groups digits.
                    foreach (var e in zip.Entries) list.Items.Add(new ListViewItem(new[] { e.FullName, e.Length.ToString("N0"), e.LastWriteTime.ToString() }));
                }
                contentPanel.Controls.Add(list);
                return true;
            }
            catch (InvalidDataException)
            {
                // ZipFile throws this for a file that is not a valid zip.
                return false;
            }
        }
    }

    /// <summary>Project plans: no library here draws them, so only their information, as for unknown files.</summary>
    public class MsProjectForm : UnknownFileForm { }

    /// <summary>Diagram stencils: one picture per master, drawn by the diagram library.</summary>
    public class VisioStencilsForm : FileViewerForm
    {
        protected override bool LoadContent()
        {
            // A new directory for each open, so only this file's PNGs are listed below.
            string dir = Util.FileUtils.GetTempCacheFilePath(Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            var task = new fvp3.Task.VisioStencilsLoadTask(currentFilePath, new object[] { dir });
            task.Execute();
            // The task reports failure through GetError, not a return value; a non-empty error
            // rejects the file.
            if (!string.IsNullOrEmpty(task.GetError())) return false;
            var pictures = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true };
            foreach (string png in Directory.GetFiles(dir, "*.png")) pictures.Controls.Add(new PictureBox { Image = Image.FromFile(png), SizeMode = PictureBoxSizeMode.AutoSize });
            contentPanel.Controls.Add(pictures);
            return true;
        }
    }

    /// <summary>
    /// Audio and video: the media properties and tags, read by TagLibSharp. The player module is
    /// not in this build, so nothing plays.
    /// </summary>
    public class AVForm2 : FileViewerForm
    {
        protected override bool LoadContent()
        {
            try
            {
                using (var f = TagLib.File.Create(currentFilePath))
                {
                    var p = f.Properties;
                    // Values a file lacks print as zero or empty, such as Video: 0x0 for an
                    // audio-only file.
                    ShowText(p.MediaTypes + "\r\nDuration: " + p.Duration + "\r\nCodec: " + p.Description + "\r\nAudio: " + p.AudioSampleRate + " Hz, "
                        + p.AudioChannels + " ch, " + p.AudioBitrate + " kbps\r\nVideo: " + p.VideoWidth + "x" + p.VideoHeight
                        + "\r\nTitle: " + f.Tag.Title + "\r\nArtist: " + f.Tag.JoinedPerformers);
                }
                return true;
            }
            catch (Exception)
            {
                // Formats TagLib does not know and damaged files both end here as false.
                return false;
            }
        }
    }

    /// <summary>Files no viewer can show: only their information, so the file-info panel is shown whatever the setting.</summary>
    public class UnknownFileForm : FileViewerForm
    {
        public UnknownFileForm()
        {
            // The base constructor hid the panel when the setting says so; toggling undoes that,
            // so this form shows the file information it is opened for.
            if (Globals.LocalSettings != null && !Globals.LocalSettings.ShowFileInfoPanel) ToggleFileInfoView();
        }
    }
}
