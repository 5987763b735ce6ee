// Stand-in additions for DevExpress.XtraRichEdit used by 013 (about box and notes window): view and
// layout settings, RTF text, loading from a stream, saving in a format, appending another document.
using System.IO;
using System.Windows.Forms;

namespace DevExpress.XtraRichEdit
{
    public enum RichEditViewType { PrintLayout, Draft, Simple, ReadingLayout }
    public enum DocumentLayoutUnit { Document, Twip, Pixel, Point }
    public enum RichEditScrollbarVisibility { Auto, Visible, Hidden }

    public partial class RichEditControl
    {
        public RichEditViewType ActiveViewType { get; set; }
        public DocumentLayoutUnit LayoutUnit { get; set; }
        public string RtfText { get { return Rtf; } set { Rtf = value; } }
        public void LoadDocument(Stream stream) { LoadFile(stream, RichTextBoxStreamType.RichText); Modified = false; }
        public void SaveDocument(string fileName, DocumentFormat format) { Document.SaveDocument(fileName, format); }
        public void SaveDocument(Stream stream, DocumentFormat format) { SaveFile(stream, format == DocumentFormat.Rtf ? RichTextBoxStreamType.RichText : RichTextBoxStreamType.PlainText); }
    }

    public partial class RichEditControlOptions
    {
        public partial class ScrollbarOptions { public RichEditScrollbarVisibility Visibility { get; set; } }
        public ScrollbarOptions HorizontalScrollbar { get; } = new ScrollbarOptions();
        public partial class HyperlinkOptions { public bool ShowToolTip { get; set; } = true; }
    }

}

namespace DevExpress.XtraRichEdit.API.Native
{
    public partial class Document
    {
        /// <summary>
        /// Empty in this stub, so nothing is appended, whereas DevExpress appends the content of
        /// the given range to the end of the document.
        /// </summary>
        public void AppendDocumentContent(DocumentRange range) { }
    }
}
