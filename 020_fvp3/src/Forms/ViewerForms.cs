using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.XtraRichEdit;
using DevExpress.XtraSpreadsheet;
using fvp3.Data;

namespace fvp3.Forms
{
    /// <summary>
    /// Shows the pages of a PDF (or of the PDF preview inside an Apple .pages/.key file, or of a PDF
    /// taken out of a DICOM file) one under another. Presentations and diagrams need a converter
    /// this build lacks, so they are not opened here.
    /// </summary>
    public class PdfiumForm : FileViewerForm
    {
        public const int MaxPages = 50;

        public string DicomEncapsulatedPdfPath { get; set; }

        protected override bool LoadContent()
        {
            string pdfPath = currentFilePath;
            if (!string.IsNullOrEmpty(DicomEncapsulatedPdfPath))
            {
                pdfPath = DicomEncapsulatedPdfPath;
            }
            else if (currentFileType == FileType.pages || currentFileType == FileType.key)
            {
                pdfPath = Util.FileUtils.GetTempCacheFilePath(Guid.NewGuid() + ".pdf");
                if (!Helper.AppleQuickLookHelper.WriteQuickLookPreviewFile(Helper.QuickLookType.Pdf, currentFilePath, pdfPath)) return false;
            }
            else if (currentFileType.Category != FileTypeCategory.Pdf)
            {
                return false;
            }

            var helper = new Helper.PdfiumHelper();
            if (helper.LoadDocument(pdfPath) != Helper.PdfiumHelper.PdfResult.OK) return false;
            var pages = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false };
            var doc = helper.GetPdfDocument();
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
            int w = (int)Math.Round(page.Width * 96 / 72), h = (int)Math.Round(page.Height * 96 / 72);
            var bitmap = new Patagames.Pdf.Net.PdfBitmap(w, h, true);
            bitmap.FillRect(0, 0, w, h, Patagames.Pdf.FS_COLOR.White);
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
                using (var fs = File.OpenRead(currentFilePath)) image = new Bitmap(Image.FromStream(fs));
                contentPanel.Controls.Add(new PictureBox { Image = image, Dock = DockStyle.Fill, SizeMode = PictureBoxSizeMode.Zoom });
                return true;
            }
            catch (Exception)
            {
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
            richEditControl.LoadDocument(currentFilePath);
            fileOpenedCallbacks?.FileOpenedCallback(this, currentFilePath, currentFileType, false);
            return true;
        }

        public void SaveButtonStateUpdated(bool enabled) { }

        public bool DoSave()
        {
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
            contentPanel.Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 9f), Text = File.ReadAllText(currentFilePath) });
            return true;
        }
    }

    /// <summary>E-mail messages.</summary>
    public class EmailForm : FileViewerForm
    {
        public EmailForm(IHomeOperations homeOperations) { }
    }

    /// <summary>Web pages.</summary>
    public class WebForm : FileViewerForm
    {
        public WebForm(IHomeOperations homeOperations) { }
    }

    /// <summary>Archives.</summary>
    public class ArchiveForm : FileViewerForm { }

    /// <summary>Project plans.</summary>
    public class MsProjectForm : FileViewerForm { }

    /// <summary>Diagram stencils.</summary>
    public class VisioStencilsForm : FileViewerForm { }

    /// <summary>Audio and video; the player module is not in this build, so it cannot open a file.</summary>
    public class AVForm2 : FileViewerForm
    {
        protected override bool LoadContent() { return false; }
    }

    /// <summary>Files no viewer can show: only their information.</summary>
    public class UnknownFileForm : FileViewerForm { }
}
