// Stands in for FastColoredTextBox (a code editor control): a plain multi-line TextBox without
// syntax colouring; only the members that the callers use.
using System.Drawing;
using System.Windows.Forms;

namespace FastColoredTextBoxNS
{
    public enum Language { Custom, CSharp, VB, HTML, XML, SQL, PHP, JS, Lua }
    public enum HighlightingRangeType { ChangedRange, VisibleRange, AllTextRange }

    public struct Place
    {
        public Place(int iChar, int iLine) { this.iChar = iChar; this.iLine = iLine; }
        public int iChar;
        public int iLine;
    }

    /// <summary>The selected text as start and end places (line, column).</summary>
    public class Range
    {
        public Place Start { get; set; }
        public Place End { get; set; }
    }

    public class FastColoredTextBox : TextBox, System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public FastColoredTextBox() { Multiline = true; ScrollBars = ScrollBars.Both; AcceptsTab = true; }
        public bool AutoIndentExistingLines { get; set; }
        public Size AutoScrollMinSize { get; set; }
        public Brush BackBrush { get; set; }
        public int CharHeight { get; set; }
        public int CharWidth { get; set; }
        public string CommentPrefix { get; set; }
        public Color DisabledColor { get; set; }
        public HighlightingRangeType HighlightingRangeType { get; set; }
        public bool IsReplaceMode { get; set; }
        public Language Language { get; set; }
        public char LeftBracket { get; set; }
        public char LeftBracket2 { get; set; }
        public char RightBracket { get; set; }
        public char RightBracket2 { get; set; }
        public Padding Paddings { get; set; }
        public Color SelectionColor { get; set; }
        public bool ShowFoldingLines { get; set; }
        public bool VirtualSpace { get; set; }
        public int Zoom { get; set; } = 100;

        public Range Selection
        {
            get
            {
                Place Em(int pos) { int linha = GetLineFromCharIndex(pos); return new Place(pos - GetFirstCharIndexFromLine(linha), linha); }
                return new Range { Start = Em(SelectionStart), End = Em(SelectionStart + SelectionLength) };
            }
        }

        /// <summary>Folding is not shown by this plain editor: the lines stay as they are.</summary>
        public void CollapseBlock(int fromLine, int toLine) { }
    }
}
