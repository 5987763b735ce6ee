// Stand-in for DevExpress.XtraRichEdit (rich-text editor, its document API and ribbon items): the members
// 009 (AlreLor.WinForms) uses. The document is the RichTextBox's own text; HTML is kept as plain text.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.XtraRichEdit.API.Native;

namespace DevExpress.XtraRichEdit
{
    public enum DocumentFormat { Undefined, PlainText, Rtf, Html, OpenXml, Mht, WordML, OpenDocument, ePub, Doc, FlatOpc }
    public enum RichEditBaseValueSource { Auto, Document, Control }
    public enum DocumentCapability { Default, Disabled, Enabled, Hidden }

    public partial class RichEditControl
    {
        Document document;
        public Document Document { get { return document ?? (document = new Document(this)); } }
        public RichEditViews Views { get; } = new RichEditViews();
        public RichEditControlOptions Options { get; } = new RichEditControlOptions();
        public RichEditAppearance Appearance { get; } = new RichEditAppearance();
        public string HtmlText { get { return Document.HtmlText; } }
        public event EventHandler InitializeDocument;
        public event HyperlinkClickEventHandler HyperlinkClick;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event CancelEventHandler DocumentClosing;
        /// <summary>
        /// Both do nothing here; the real control suspends and resumes its updates between them.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { }
        public bool SaveDocument()
        {
            // Returns false without any dialog when CurrentFileName is empty, and LoadDocument
            // here never sets that name. The real control asks for a file name instead.
            if (string.IsNullOrEmpty(Options.DocumentSaveOptions.CurrentFileName)) return false;
            SaveDocument(Options.DocumentSaveOptions.CurrentFileName);
            return true;
        }
        /// <summary>
        /// Writes the plain text here, not a PDF as the real method does.
        /// </summary>
        public void ExportToPdf(string fileName) { Document.SaveDocument(fileName, DocumentFormat.PlainText); }
        /// <summary>
        /// Neither opens a window here; the real control shows its search form and its print
        /// preview.
        /// </summary>
        public void ShowSearchForm() { }
        public void ShowPrintPreview() { }
        public void ExecuteCommand(DevExpress.XtraRichEdit.Commands.RichEditCommand command) { command.Execute(); }
    }

    public partial class RichEditAppearance { public DevExpress.Utils.AppearanceObject Text { get; } = new DevExpress.Utils.AppearanceObject(); }

    public partial class SimpleView
    {
        public bool WordWrap { get; set; }
        public bool AdjustColorsToSkins { get; set; }
        public bool AllowDisplayLineNumbers { get; set; }
    }
    public partial class RichEditViews { public SimpleView SimpleView { get; } = new SimpleView(); }

    public partial class RichEditControlOptions
    {
        public BehaviorOptions Behavior { get; } = new BehaviorOptions();
        public CopyPasteOptions CopyPaste { get; } = new CopyPasteOptions();
        public ExportOptions Export { get; } = new ExportOptions();
        public LayoutOptions Layout { get; } = new LayoutOptions();
        public DocumentCapabilitiesOptions DocumentCapabilities { get; } = new DocumentCapabilitiesOptions();
        public DocumentSaveOptions DocumentSaveOptions { get; } = new DocumentSaveOptions();
        public HyperlinkOptions Hyperlinks { get; } = new HyperlinkOptions();
        public partial class BehaviorOptions { public RichEditBaseValueSource FontSource { get; set; } public DocumentCapability SaveAs { get; set; } }
        public partial class CopyPasteOptions { public InsertOptions InsertOptions { get; set; } }
        public partial class ExportOptions { public DevExpress.XtraRichEdit.Export.HtmlDocumentExporterOptions Html { get; } = new DevExpress.XtraRichEdit.Export.HtmlDocumentExporterOptions(); }
        public partial class LayoutOptions { public SimpleViewLayoutOptions SimpleView { get; } = new SimpleViewLayoutOptions(); }
        public partial class SimpleViewLayoutOptions { public bool AllowTablesToExtendIntoMargins { get; set; } }
        public partial class DocumentCapabilitiesOptions { public DocumentCapability Comments { get; set; } public DocumentCapability Bookmarks { get; set; } }
        public partial class HyperlinkOptions { public Keys ModifierKeys { get; set; } }
    }
    public partial class DocumentSaveOptions { public DocumentFormat DefaultFormat { get; set; } public string CurrentFileName { get; set; } }

    public partial class HyperlinkInfo { public string NavigateUri { get; set; } }
    public partial class HyperlinkClickEventArgs : EventArgs { public bool Handled { get; set; } public HyperlinkInfo Hyperlink { get; set; } = new HyperlinkInfo(); }
    public delegate void HyperlinkClickEventHandler(object sender, HyperlinkClickEventArgs e);

    public partial class RichEditPopupMenu : DevExpress.Utils.Menu.DXPopupMenu { }
    public partial class PopupMenuShowingEventArgs : EventArgs { public RichEditPopupMenu Menu { get; set; } = new RichEditPopupMenu(); }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    /// <summary>A document without a control: keeps its text in a RichTextBox of its own.</summary>
    public partial class RichEditDocumentServer : IDisposable
    {
        readonly RichTextBox box = new RichTextBox();
        Document document;
        public Document Document { get { return document ?? (document = new Document(box)); } }
        /// <summary>
        /// Both ways the bytes are UTF-8 plain text here, not the .docx package the real server
        /// uses. A null value sets empty text.
        /// </summary>
        public byte[] OpenXmlBytes { get { return Document.GetOpenXmlBytes(Document.Range); } set { box.Text = Encoding.UTF8.GetString(value ?? new byte[0]); } }
        public void Dispose() { box.Dispose(); }
    }
}

namespace DevExpress.XtraRichEdit.Export.Html { public enum CssPropertiesExportType { Style, Link, Inline } }

namespace DevExpress.XtraRichEdit.Export
{
    using DevExpress.XtraRichEdit.Export.Html;
    public partial class HtmlDocumentExporterOptions
    {
        public bool EmbedImages { get; set; }
        public CssPropertiesExportType CssPropertiesExportType { get; set; }
        public bool DefaultCharacterPropertiesExportToCss { get; set; }
    }
}


namespace DevExpress.XtraRichEdit.Commands
{
    public partial class SelectAllCommand : RichEditCommand
    {
        public SelectAllCommand(IRichEditControl control) : base(control) { }
        protected override void ExecuteCore() { ((TextBoxBase)Control).SelectAll(); }
    }
}

namespace DevExpress.XtraRichEdit.API.Native
{
    public enum InsertOptions { KeepSourceFormatting, MatchDestinationFormatting, KeepTextOnly }
    public enum ParagraphLineSpacing { Single, Sesquialteral, Double, Multiple, Exactly, AtLeast }

    public partial class DocumentRange { public int Start { get; set; } public int Length { get; set; } }
    public partial class DocumentProperties { public string Title { get; set; } public string Creator { get; set; } }
    public partial class CharacterPropertiesBase
    {
        public string FontName { get; set; }
        public float? FontSize { get; set; }
        public bool? Bold { get; set; }
        public bool? Italic { get; set; }
        public System.Drawing.Color? ForeColor { get; set; }
        public System.Drawing.Color? BackColor { get; set; }
    }
    public partial class CharacterStyle : CharacterPropertiesBase { public string Name { get; set; } }
    public partial class ParagraphProperties { public ParagraphLineSpacing? LineSpacingType { get; set; } }
    public partial class CharacterStyleCollection : List<CharacterStyle>
    {
        public CharacterStyleCollection() { Add(new CharacterStyle { Name = "Default Paragraph Font", FontSize = 10 }); }
        public CharacterStyle this[string name] { get { return Find(c => c.Name == name); } }
        public CharacterStyle CreateNew() { return new CharacterStyle(); }
    }
    public partial class SectionCollection : List<object> { }

    /// <summary>The document of a RichTextBox: text in, text and RTF out.</summary>
    public partial class Document
    {
        readonly TextBoxBase box;
        public Document(TextBoxBase box) { this.box = box; }
        public CharacterStyleCollection CharacterStyles { get; } = new CharacterStyleCollection();
        public CharacterPropertiesBase DefaultCharacterProperties { get; } = new CharacterPropertiesBase();
        public ParagraphProperties DefaultParagraphProperties { get; } = new ParagraphProperties();
        public DocumentProperties DocumentProperties { get; } = new DocumentProperties();
        public SectionCollection Sections { get; } = new SectionCollection { new object() };
        public string Text { get { return box.Text; } }
        public DocumentRange Range { get { return new DocumentRange { Start = 0, Length = box.TextLength }; } }
        public DocumentRange Selection { get { return new DocumentRange { Start = box.SelectionStart, Length = box.SelectionLength }; } }
        /// <summary>
        /// This HTML is only the encoded plain text inside pre tags; the real HtmlText also carries
        /// the formatting.
        /// </summary>
        internal string HtmlText { get { return "<html><body><pre>" + System.Net.WebUtility.HtmlEncode(box.Text) + "</pre></body></html>"; } }
        string Slice(DocumentRange r) { return r == null ? "" : box.Text.Substring(r.Start, Math.Min(r.Length, box.TextLength - r.Start)); }
        public void AppendText(string text) { box.AppendText(text ?? ""); }
        public void AppendHtmlText(string html)
        {
            // Tags are stripped rather than rendered. A line break, or the end of a p or div,
            // becomes a newline, and entities are then decoded, so "<p>a&amp;b</p>" appends
            // "a&b\n".
            var t = Regex.Replace(html ?? "", @"<br\s*/?>|</div>|</p>", "\n", RegexOptions.IgnoreCase);
            box.AppendText(System.Net.WebUtility.HtmlDecode(Regex.Replace(t, "<[^>]*>", "")));
        }
        public void Delete(DocumentRange r) { Replace(r, ""); }
        public void Replace(DocumentRange r, string text)
        {
            if (r == null) return;
            // The whole text is rebuilt and reassigned here, so formatting anywhere in the box is
            // lost; the real API changes only the range.
            box.Text = box.Text.Substring(0, r.Start) + text + box.Text.Substring(Math.Min(box.TextLength, r.Start + r.Length));
        }
        public byte[] GetOpenXmlBytes(DocumentRange r) { return Encoding.UTF8.GetBytes(Slice(r)); }
        public void SaveDocument(string fileName, DocumentFormat format)
        {
            var rtb = box as RichTextBox;
            // Only Rtf on a RichTextBox keeps formatting here. Html and Mht write HtmlText, and
            // every other format, OpenXml included, writes plain text, where the real method
            // writes each format.
            if (format == DocumentFormat.Rtf && rtb != null) rtb.SaveFile(fileName, RichTextBoxStreamType.RichText);
            else if (format == DocumentFormat.Html || format == DocumentFormat.Mht) File.WriteAllText(fileName, HtmlText);
            else File.WriteAllText(fileName, box.Text);
        }
    }
}

namespace DevExpress.XtraRichEdit.Model { public partial class DocumentModel { } }
namespace DevExpress.XtraRichEdit.Forms.Design { public partial class RichEditFormsDesign { } }

namespace DevExpress.XtraRichEdit.UI
{
    using DevExpress.XtraBars;
    public partial class ChangeTableBorderColorItem : BarButtonItem { }
    public partial class ToggleTableCellsBottomBorderItem : BarButtonItem { }
    public partial class ToggleTableCellsTopBorderItem : BarButtonItem { }
    public partial class ToggleTableCellsLeftBorderItem : BarButtonItem { }
    public partial class ToggleTableCellsRightBorderItem : BarButtonItem { }
    public partial class ResetTableCellsAllBordersItem : BarButtonItem { }
    public partial class ToggleTableCellsAllBordersItem : BarButtonItem { }
    public partial class ToggleTableCellsOutsideBorderItem : BarButtonItem { }
    public partial class ToggleTableCellsInsideBorderItem : BarButtonItem { }
    public partial class ToggleTableCellsInsideHorizontalBorderItem : BarButtonItem { }
    public partial class ToggleTableCellsInsideVerticalBorderItem : BarButtonItem { }
    public partial class ToggleShowTableGridLinesItem : BarButtonItem { }
    public partial class ChangeTableCellsShadingItem : BarButtonItem { }
    public partial class SelectTableCellItem : BarButtonItem { }
    public partial class SelectTableColumnItem : BarButtonItem { }
    public partial class SelectTableRowItem : BarButtonItem { }
    public partial class SelectTableItem : BarButtonItem { }
    public partial class ShowTablePropertiesFormItem : BarButtonItem { }
    public partial class ShowDeleteTableCellsFormItem : BarButtonItem { }
    public partial class DeleteTableColumnsItem : BarButtonItem { }
    public partial class DeleteTableRowsItem : BarButtonItem { }
    public partial class DeleteTableItem : BarButtonItem { }
    public partial class InsertTableRowAboveItem : BarButtonItem { }
    public partial class InsertTableRowBelowItem : BarButtonItem { }
    public partial class InsertTableColumnToLeftItem : BarButtonItem { }
    public partial class InsertTableColumnToRightItem : BarButtonItem { }
    public partial class MergeTableCellsItem : BarButtonItem { }
    public partial class ShowSplitTableCellsForm : BarButtonItem { }
    public partial class SplitTableItem : BarButtonItem { }
    public partial class ToggleTableAutoFitContentsItem : BarButtonItem { }
    public partial class ToggleTableAutoFitWindowItem : BarButtonItem { }
    public partial class ToggleTableFixedColumnWidthItem : BarButtonItem { }
    public partial class ToggleTableCellsTopLeftAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsMiddleLeftAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsBottomLeftAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsTopCenterAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsMiddleCenterAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsBottomCenterAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsTopRightAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsMiddleRightAlignmentItem : BarButtonItem { }
    public partial class ToggleTableCellsBottomRightAlignmentItem : BarButtonItem { }
    public partial class ShowTableOptionsFormItem : BarButtonItem { }
    public partial class ChangeFloatingObjectFillColorItem : BarButtonItem { }
    public partial class ChangeFloatingObjectOutlineColorItem : BarButtonItem { }
    public partial class SetFloatingObjectInlineTextWrapTypeItem : BarButtonItem { }
    public partial class SetFloatingObjectSquareTextWrapTypeItem : BarButtonItem { }
    public partial class SetFloatingObjectTightTextWrapTypeItem : BarButtonItem { }
}
