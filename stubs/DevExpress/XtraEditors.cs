// Stand-in for DevExpress.XtraEditors (forms, buttons, labels, panels, editors, XtraMessageBox):
// each control derives from the nearest Windows Forms control; editors host a plain WinForms control.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum ImageLocation { Default, TopCenter, TopLeft, TopRight, MiddleCenter, MiddleLeft, MiddleRight, BottomCenter, BottomLeft, BottomRight }
    public enum ImageAlignToText { None, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom, TopLeft, TopCenter, TopRight, BottomLeft, BottomCenter, BottomRight }
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum SplitFixedPanel { None, Panel1, Panel2 }
    public enum ScrollUIMode { Default, Desktop, Touch, Fluent }
    public enum ColumnFilterPopupMode { Default, Classic, Excel }
    public enum FilterEditorViewMode { Visual, Text, VisualAndText, TextAndVisual }
    public enum FindMode { Default, Always, FindClick }
    public enum FindPanelBehavior { Default, Filter, Search }
    public enum NavigatorButtonType { Custom, First, PrevPage, Prev, Next, NextPage, Last, Append, Remove, Edit, EndEdit, CancelEdit }
    public enum NavigatorButtonsTextLocation { None, Begin, Center, End }

    public partial class XtraForm : Form
    {
        /// <summary>
        /// Appearance, LookAndFeel and AllowFormGlass are stored but never applied in this stub, so
        /// setting a skin or colors here changes nothing, unlike DevExpress, which paints the form
        /// with them.
        /// </summary>
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public DefaultBoolean AllowFormGlass { get; set; }
        public bool AllowHtmlText { get; set; }
    }

    public partial class XtraBaseForm : XtraForm { }

    public partial class XtraUserControl : UserControl
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public partial class BaseStyleControl : Control
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public partial class XtraScrollableControl : Panel
    {
        public XtraScrollableControl() { AutoScroll = true; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public partial class ImageOptions
    {
        public Image Image { get; set; }
        public int ImageIndex { get; set; } = -1;
        public object Images { get; set; }
        public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public SvgImageColorizationMode SvgImageColorizationMode { get; set; }
        public DefaultBoolean AllowGlyphSkinning { get; set; }
    }

    public partial class SimpleButtonImageOptions : ImageOptions
    {
        public ImageLocation Location { get; set; }
        public ImageAlignToText ImageToTextAlignment { get; set; }
        public int ImageToTextIndent { get; set; }
        public ImageList ImageList { get; set; }
    }

    public partial class SimpleButton : Button
    {
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHovered { get; } = new AppearanceObject();
        public AppearanceObject AppearancePressed { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public BorderStyles ButtonStyle { get; set; }
        public DefaultBoolean ShowFocusRectangle { get; set; }
        public DefaultBoolean AllowHtmlDraw { get; set; }
        public ImageLocation ImageLocation { get; set; }
        HoverTip tip;
        /// <summary>Shown on hover.</summary>
        public string ToolTip { get { return tip?.Text; } set { (tip = tip ?? new HoverTip(this)).Text = value; } }
        /// <summary>
        /// ToolTipIconType, ToolTipTitle and SuperTip are only stored, and the hover tip shows just
        /// ToolTip's text, unlike DevExpress, which also shows the icon, title and super tip.
        /// </summary>
        public ToolTipIconType ToolTipIconType { get; set; }
        public string ToolTipTitle { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public bool AllowFocus { get; set; } = true;
        public PaintStyles PaintStyle { get; set; }
        public Size CalcBestSize() { return GetPreferredSize(Size.Empty); }
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            if (Image == null && ImageOptions.Image != null) { Image = ImageOptions.Image; TextImageRelation = TextImageRelation.ImageBeforeText; }
        }
    }
    public enum PaintStyles { Default, Light }

    public partial class DropDownButton : SimpleButton
    {
        public object DropDownControl { get; set; }
        public bool ActAsDropDown { get; set; }
        public DropDownArrowStyle DropDownArrowStyle { get; set; }
    }
    public enum DropDownArrowStyle { Default, Hide, Show, SplitButton }

    public partial class LabelControl : Label
    {
        LabelAutoSizeMode autoSizeMode;
        public LabelControl() { AutoSize = true; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHovered { get; } = new AppearanceObject();
        /// <summary>Vertical: the width stays and the text wraps in it, the height fits the text.</summary>
        public LabelAutoSizeMode AutoSizeMode { get { return autoSizeMode; } set { autoSizeMode = value; if (Wraps) AutoSize = false; FitHeight(); } }
        /// <summary>The Text's simple markup is shown as plain text.</summary>
        public bool AllowHtmlString { get; set; }
        bool Wraps { get { return autoSizeMode == LabelAutoSizeMode.Vertical; } }
        string Shown { get { string shown; Links(out shown); return shown; } }
        void FitHeight() { if (Wraps) Height = TextRenderer.MeasureText(Shown, Font, new Size(Width, 0), TextFormatFlags.WordBreak).Height; }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); FitHeight(); }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); FitHeight(); }
        protected override void OnResize(EventArgs e) { base.OnResize(e); FitHeight(); }
        /// <summary>Auto-sized to the text it shows; where another control stands in its row, it keeps to the room before that control and wraps its text there.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            Size size = Measure(proposedSize);
            int room = Parent == null ? int.MaxValue : Parent.Controls.Cast<Control>().Where(c => c != this && c.Left > Left && c.Top < Top + size.Height && c.Bottom > Top)
                .Select(c => c.Left - c.Margin.Left - Margin.Right - Left).DefaultIfEmpty(int.MaxValue).Min();
            return size.Width <= room ? size : Measure(new Size(room, 0));
        }
        Size Measure(Size proposed) { return AllowHtmlString ? TextRenderer.MeasureText(Shown, Font, proposed, TextFormatFlags.WordBreak) : base.GetPreferredSize(proposed); }
        /// <summary>Wrapped, marked-up or link text is drawn in its HAlignment, its links in blue.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!AllowHtmlString && !Wraps && !(this is HyperlinkLabelControl)) { base.OnPaint(e); return; }
            string shown; var links = Links(out shown);
            using (var f = Format())
            {
                var areas = LinkAreas(e.Graphics, shown, links, f);
                foreach (var a in areas) e.Graphics.ExcludeClip(a);
                using (var b = new SolidBrush(Enabled ? ForeColor : SystemColors.GrayText)) e.Graphics.DrawString(shown, Font, b, ClientRectangle, f);
                foreach (var a in areas) { e.Graphics.Clip = a; e.Graphics.DrawString(shown, Font, Enabled ? Brushes.Blue : SystemBrushes.GrayText, ClientRectangle, f); }
            }
        }
        /// <summary>A click on a link's text raises HyperlinkClick with its Link and Text.</summary>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            string shown; var links = Links(out shown);
            using (var g = CreateGraphics()) using (var f = Format())
            {
                var areas = LinkAreas(g, shown, links, f);
                for (int i = 0; i < areas.Length; i++)
                    if (areas[i].IsVisible(e.Location)) { HyperlinkClick?.Invoke(this, new HyperlinkClickEventArgs { Link = links[i].Key, Text = shown.Substring(links[i].Value.First, links[i].Value.Length) }); return; }
            }
        }
        StringFormat Format()
        {
            var h = Appearance.TextOptions.HAlignment;
            return new StringFormat { Alignment = h == HorzAlignment.Center ? StringAlignment.Center : h == HorzAlignment.Far ? StringAlignment.Far : StringAlignment.Near };
        }
        /// <summary>The shown text's links (target, character range); a HyperlinkLabelControl's text without links is one.</summary>
        List<KeyValuePair<string, CharacterRange>> Links(out string shown)
        {
            var links = new List<KeyValuePair<string, CharacterRange>>();
            shown = (AllowHtmlString ? PlainText(Text, links) : Text) ?? "";
            if (this is HyperlinkLabelControl && links.Count == 0) links.Add(new KeyValuePair<string, CharacterRange>(shown, new CharacterRange(0, shown.Length)));
            return links;
        }
        Region[] LinkAreas(Graphics g, string shown, List<KeyValuePair<string, CharacterRange>> links, StringFormat f)
        {
            if (links.Count == 0) return new Region[0];
            f.SetMeasurableCharacterRanges(links.ConvertAll(l => l.Value).ToArray());
            return g.MeasureCharacterRanges(shown, Font, ClientRectangle, f);
        }
        /// <summary>The text without its simple markup (&lt;b&gt;, &lt;i&gt;, &lt;u&gt;, &lt;href=...&gt;, ...); &lt;br&gt; as a line break.
        /// Links, where given, gets each &lt;href=...&gt;'s target (its entities decoded) and its text's range.</summary>
        internal static string PlainText(string html, List<KeyValuePair<string, CharacterRange>> links = null)
        {
            if (html == null) return null;
            int delta = 0, start = 0; string href = null;
            return Regex.Replace(html, @"<br\s*/?>|</?([a-z]+)(=([^<>]*))?>", m =>
            {
                string r = m.Groups[1].Success ? "" : "\n"; int at = m.Index + delta; delta += r.Length - m.Length;
                if (links != null && m.Groups[1].Value.Equals("href", StringComparison.OrdinalIgnoreCase))
                    if (m.Value[1] != '/') { href = System.Net.WebUtility.HtmlDecode(m.Groups[3].Value); start = at; }
                    else if (href != null) links.Add(new KeyValuePair<string, CharacterRange>(href, new CharacterRange(start, at - start)));
                return r;
            }, RegexOptions.IgnoreCase);
        }
        /// <summary>
        /// LineVisible and ShowLineShadow are only stored, and no line is drawn beside the text,
        /// unlike DevExpress's LabelControl.
        /// </summary>
        public bool LineVisible { get; set; }
        public bool ShowLineShadow { get; set; }
        public string ToolTip { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public ImageAlignToText ImageAlignToText { get; set; }
        public event HyperlinkClickEventHandler HyperlinkClick;
    }
    public delegate void HyperlinkClickEventHandler(object sender, HyperlinkClickEventArgs e);

    public partial class HyperlinkLabelControl : LabelControl
    {
        public HyperlinkLabelControl() { ForeColor = Color.Blue; Cursor = Cursors.Hand; }
    }

    public partial class GroupControl : GroupBox
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        /// <summary>
        /// ShowCaption is only stored, and the GroupBox still draws its caption when it is false,
        /// unlike DevExpress, which hides it.
        /// </summary>
        public bool ShowCaption { get; set; } = true;
        public ImageOptions CaptionImageOptions { get; } = new ImageOptions();
    }

    public partial class PanelControl : Panel
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        /// <summary>
        /// The new BorderStyle hides Panel's own and is only stored, so the panel's border does not
        /// follow it, unlike DevExpress, where it sets the drawn border.
        /// </summary>
        public new BorderStyles BorderStyle { get; set; }
    }

    public partial class SplitGroupPanel : Panel
    {
        public bool ShowCaption { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public partial class SplitContainerControl : SplitContainer
    {
        public new SplitFixedPanel FixedPanel { get { return (SplitFixedPanel)(int)base.FixedPanel; } set { base.FixedPanel = (System.Windows.Forms.FixedPanel)(int)value; } }
        public bool Horizontal { get { return Orientation == Orientation.Vertical; } set { Orientation = value ? Orientation.Vertical : Orientation.Horizontal; } }
        /// <summary>The fixed panel's size: Panel2's where it is fixed, else Panel1's.</summary>
        public int SplitterPosition
        {
            get { return base.FixedPanel == System.Windows.Forms.FixedPanel.Panel2 ? (Horizontal ? Width : Height) - SplitterDistance - SplitterWidth : SplitterDistance; }
            set { if (value > 0) try { SplitterDistance = base.FixedPanel == System.Windows.Forms.FixedPanel.Panel2 ? (Horizontal ? Width : Height) - value - SplitterWidth : value; } catch (Exception) { } }
        }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public partial class SplitterControl : Splitter
    {
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public partial class BaseListBoxControl : ListBox, ISupportInitialize
    {
        /// <summary>
        /// BeginInit and EndInit have empty bodies here, so nothing is deferred during
        /// initialization.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public ToolTipIconType ToolTipIconType { get; set; }
        public int ItemCount { get { return Items.Count; } }
        /// <summary>
        /// Only stored, so the list's border does not change, unlike DevExpress.
        /// </summary>
        public new BorderStyles BorderStyle { get; set; }
        public bool HotTrackItems { get; set; }
    }

    public partial class ListBoxControl : BaseListBoxControl { }

    public partial class CheckedListBoxControl : CheckedListBox
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public int ItemCount { get { return Items.Count; } }
        public new BorderStyles BorderStyle { get; set; }
        public bool HotTrackItems { get; set; }
        public ToolTipIconType ToolTipIconType { get; set; }
        public new CheckState GetItemCheckState(int index) { return base.GetItemCheckState(index); }
        public new void SetItemChecked(int index, bool value) { base.SetItemChecked(index, value); }
    }

    public partial class XtraMessageShowingArgs : EventArgs
    {
        public XtraMessageShowingArgs(Form form) { Form = form; }
        public Form Form { get; }
        public XtraMessageBoxForm MessageBoxForm { get { return Form as XtraMessageBoxForm; } }
    }
    public delegate void XtraMessageShowingEventHandler(object sender, XtraMessageShowingArgs e);

    public partial class XtraMessageBoxPossibilities
    {
        public bool IgnoreAutoTextWrap { get; set; }
    }

    public partial class XtraMessageBoxArgs
    {
        public XtraMessageBoxArgs() { }
        public XtraMessageBoxArgs(IWin32Window owner, string text, string caption) { Owner = owner; Text = text; Caption = caption; }
        public IWin32Window Owner { get; set; }
        public string Text { get; set; }
        public string Caption { get; set; }
        public Icon Icon { get; set; }
        public DialogResult[] Buttons { get; set; } = new[] { DialogResult.OK };
        public int DefaultButtonIndex { get; set; }
        public DefaultBoolean AllowHtmlText { get; set; }
        public XtraMessageBoxPossibilities Possibilities { get; } = new XtraMessageBoxPossibilities();
        public event XtraMessageShowingEventHandler Showing;
        internal void RaiseShowing(Form f) { Showing?.Invoke(this, new XtraMessageShowingArgs(f)); }
    }

    /// <summary>Plain message form: the text and one SimpleButton per dialog result.</summary>
    public partial class XtraMessageBoxForm : XtraBaseForm
    {
        public XtraMessageBoxForm() { }
        public XtraMessageBoxForm(XtraMessageBoxArgs args)
        {
            Text = args.Caption; FormBorderStyle = FormBorderStyle.FixedDialog; MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent; ClientSize = new Size(420, 150);
            if (args.Icon != null) Icon = args.Icon;
            // The text goes into a plain Label, so AllowHtmlText and Possibilities have no effect
            // in this stub, while DevExpress can render markup in the text.
            var label = new Label { Text = args.Text, Location = new Point(12, 12), Size = new Size(396, 90), Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom };
            Controls.Add(label);
            int x = ClientSize.Width - 12;
            for (int i = args.Buttons.Length - 1; i >= 0; i--)
            {
                // Each button's caption is the DialogResult's enum name, such as "Yes" or
                // "Cancel", not a localized caption as in DevExpress.
                var b = new SimpleButton { Text = args.Buttons[i].ToString(), DialogResult = args.Buttons[i], Size = new Size(80, 26) };
                x -= b.Width + 6;
                b.Location = new Point(x, ClientSize.Height - 38);
                Controls.Add(b);
                if (i == args.DefaultButtonIndex) AcceptButton = b;
            }
        }
    }

    public static partial class XtraMessageBox
    {
        // The box's own (non-public) conversions, which callers reach by reflection.
        static Icon MessageBoxIconToIcon(MessageBoxIcon icon)
        {
            switch (icon)
            {
                case MessageBoxIcon.Error: return SystemIcons.Error;
                case MessageBoxIcon.Question: return SystemIcons.Question;
                case MessageBoxIcon.Warning: return SystemIcons.Warning;
                case MessageBoxIcon.Information: return SystemIcons.Information;
                default: return null;
            }
        }
        static DialogResult[] MessageBoxButtonsToDialogResults(MessageBoxButtons buttons)
        {
            switch (buttons)
            {
                case MessageBoxButtons.OKCancel: return new[] { DialogResult.OK, DialogResult.Cancel };
                case MessageBoxButtons.AbortRetryIgnore: return new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore };
                case MessageBoxButtons.YesNoCancel: return new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel };
                case MessageBoxButtons.YesNo: return new[] { DialogResult.Yes, DialogResult.No };
                case MessageBoxButtons.RetryCancel: return new[] { DialogResult.Retry, DialogResult.Cancel };
                default: return new[] { DialogResult.OK };
            }
        }
        /// <summary>
        /// These two settings are only stored here, and Show never reads them, whereas in
        /// DevExpress they turn on smart wrapping of long message text and HTML rendering.
        /// </summary>
        public static bool SmartTextWrap { get; set; }
        public static DefaultBoolean AllowHtmlText { get; set; }
        /// <summary>
        /// Each Show overload that takes loose arguments opens the standard Windows message box,
        /// and the two that take a UserLookAndFeel ignore it, whereas DevExpress shows its own
        /// skinned message form.
        /// </summary>
        public static DialogResult Show(string text) { return MessageBox.Show(text); }
        public static DialogResult Show(string text, string caption) { return MessageBox.Show(text, caption); }
        public static DialogResult Show(IWin32Window owner, string text) { return MessageBox.Show(owner, text); }
        public static DialogResult Show(IWin32Window owner, string text, string caption) { return MessageBox.Show(owner, text, caption); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(text, caption, buttons); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(owner, text, caption, buttons); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(text, caption, buttons, icon); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(owner, text, caption, buttons, icon); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) { return MessageBox.Show(text, caption, buttons, icon, defaultButton); }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) { return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton); }
        public static DialogResult Show(UserLookAndFeel lookAndFeel, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(text, caption, buttons, icon); }
        public static DialogResult Show(UserLookAndFeel lookAndFeel, IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) { return MessageBox.Show(owner, text, caption, buttons, icon); }
        public static DialogResult Show(XtraMessageBoxArgs args)
        {
            using (var f = new XtraMessageBoxForm(args))
            {
                args.RaiseShowing(f);
                return f.ShowDialog(args.Owner);
            }
        }
    }

    public static partial class WindowsFormsSettings
    {
        public static DefaultBoolean AllowAutoScale { get; set; }
        public static DefaultBoolean AllowDefaultSvgImages { get; set; }
        public static DefaultBoolean AllowDpiScale { get; set; }
        public static ColumnFilterPopupMode ColumnFilterPopupMode { get; set; }
        public static DefaultBoolean DefaultAllowHtmlDraw { get; set; }
        public static Font DefaultFont { get; set; } = Control.DefaultFont;
        public static Font DefaultMenuFont { get; set; } = Control.DefaultFont;
        /// <summary>
        /// Returns false and switches on nothing in this stub, while DevExpress turns on DirectX
        /// rendering.
        /// </summary>
        public static bool ForceDirectXPaint() { return false; }
        public static DevExpress.XtraEditors.Controls.PopupMenuStyle PopupMenuStyle { get; set; }
        public static ScrollUIMode ScrollUIMode { get; set; }
        public static TouchUIMode TouchUIMode { get; set; }
        public static DefaultBoolean UseAdvancedFilterEditorControl { get; set; }
        /// <summary>
        /// SetDPIAware, LoadApplicationSettings and EnableFormSkins have empty bodies here, while
        /// in DevExpress they make the process DPI-aware, load the app's settings and skin the
        /// forms' title bars.
        /// </summary>
        public static void SetDPIAware() { }
        public static void LoadApplicationSettings() { }
        public static void EnableFormSkins() { }
    }

    public partial class NavigatorCustomButton
    {
        public NavigatorCustomButton() { }
        public NavigatorCustomButton(int imageIndex, string hint) { ImageIndex = imageIndex; Hint = hint; }
        public int ImageIndex { get; set; } = -1;
        public string Hint { get; set; }
        public object Tag { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
    }

    public partial class NavigatorButtonClickEventArgs : EventArgs
    {
        public NavigatorButtonClickEventArgs(NavigatorButtonBase button) { Button = button; }
        public NavigatorButtonBase Button { get; }
        public bool Handled { get; set; }
    }
    public delegate void NavigatorButtonClickEventHandler(object sender, NavigatorButtonClickEventArgs e);

    public partial class NavigatorButtonBase
    {
        public NavigatorButtonType ButtonType { get; set; }
        public object Tag { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
    }

    public partial class NavigatorCustomButtonCollection : List<NavigatorCustomButton>
    {
        public NavigatorCustomButton Add() { var b = new NavigatorCustomButton(); Add(b); return b; }
    }

    public partial class NavigatorButtonsBase
    {
        public object ImageList { get; set; }
        public NavigatorCustomButtonCollection CustomButtons { get; } = new NavigatorCustomButtonCollection();
        public NavigatorButtonBase Remove { get; } = new NavigatorButtonBase { ButtonType = NavigatorButtonType.Remove };
        public NavigatorButtonBase Append { get; } = new NavigatorButtonBase { ButtonType = NavigatorButtonType.Append };
        public NavigatorButtonBase Edit { get; } = new NavigatorButtonBase { ButtonType = NavigatorButtonType.Edit };
        public NavigatorButtonBase EndEdit { get; } = new NavigatorButtonBase { ButtonType = NavigatorButtonType.EndEdit };
        public NavigatorButtonBase CancelEdit { get; } = new NavigatorButtonBase { ButtonType = NavigatorButtonType.CancelEdit };
    }

    public partial class ControlNavigator : Control
    {
        /// <summary>
        /// The navigator here is an empty Control that draws no buttons and never raises
        /// ButtonClick, unlike DevExpress's ControlNavigator, which shows and handles its buttons.
        /// </summary>
        public NavigatorButtonsBase Buttons { get; } = new NavigatorButtonsBase();
        public NavigatorButtonsTextLocation TextLocation { get; set; }
        public event NavigatorButtonClickEventHandler ButtonClick;
    }
}
