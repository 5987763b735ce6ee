// Stands in for DevComponents DotNetBar: each control is the nearest Windows Forms control, styles are
// plain property bags; only the members that the callers use are here.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eBorderSide { None = 0, Left = 1, Right = 2, Top = 4, Bottom = 8, All = 15 }
    public enum eBorderType { None, SingleLine, DoubleLine, Etched, Raised, RaisedInner, Sunken }
    public enum eButtonColor { Orange, OrangeWithBackground, Blue, BlueWithBackground }
    public enum eButtonStyle { Default, ImageAndText, TextOnlyAlways }
    public enum eCollapseDirection { LeftToRight, RightToLeft, Left, DownOrRight }
    public enum eColorSchemePart { None, BarBackground, BarBackground2, BarDockedBorder, ItemText, PanelBackground, PanelBackground2, PanelBorder, PanelText, BarCaptionText }
    public enum eCornerType { Inherit, Square, Rounded, Diagonal }
    public enum eDockSide { None, Left, Right, Top, Bottom, Document }
    public enum eDotNetBarStyle { OfficeXP, Office2003, Office2007, Windows7, StyleManagerControlled, Metro }
    public enum eMenuVisibility { VisibleAlways, VisibleIfRecentlyUsed }
    public enum eStyleBorderType { None, Solid, Dash, Dot, Double, Etched }
    public enum eStyleTextAlignment { Near, Center, Far }
    public enum eTabStripAlignment { Top, Bottom, Left, Right, Center }

    public class ColorEx
    {
        public eColorSchemePart ColorSchemePart { get; set; }
        public Color Color { get; set; }
    }

    /// <summary>Style of a PanelEx/ExpandablePanel.</summary>
    public class ItemStyle
    {
        public StringAlignment Alignment { get; set; }
        public ColorEx BackColor1 { get; } = new ColorEx();
        public ColorEx BackColor2 { get; } = new ColorEx();
        public ColorEx BorderColor { get; } = new ColorEx();
        public ColorEx ForeColor { get; } = new ColorEx();
        public eBorderType Border { get; set; }
        public eBorderSide BorderSide { get; set; }
        public int GradientAngle { get; set; }
    }

    /// <summary>Element style (GroupPanel, LabelX, TextBoxX).</summary>
    public class ElementStyle
    {
        public string Class { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public int BackColorGradientAngle { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public eColorSchemePart BorderColorSchemePart { get; set; }
        public eColorSchemePart TextColorSchemePart { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public int BorderTopWidth { get; set; }
        public int CornerDiameter { get; set; }
        public eCornerType CornerType { get; set; }
        public eStyleTextAlignment TextAlignment { get; set; }
        public eStyleTextAlignment TextLineAlignment { get; set; }
    }

    public class ColorScheme
    {
        public Color BarCaptionText { get; set; }
    }

    /// <summary>Form of the suite: a plain Form.</summary>
    public class OfficeForm : Form
    {
        public bool EnableGlass { get; set; }
        public string TitleText { get => Text; set => Text = value; }
    }

    /// <summary>An item of a Bar (toolbar); Bar shows its items as ToolStrip items.</summary>
    public class BaseItem : Component
    {
        internal ToolStripItem ToolItem;
        private string text;
        public string Name { get; set; }
        public virtual string Text { get => text; set { text = value; if (ToolItem != null) ToolItem.Text = value; } }
        public bool BeginGroup { get; set; }
        /// <summary>
        /// Visible and Enabled are copied to the toolbar item only when it is first made, so later
        /// changes do not hide or disable a shown item as they do in DotNetBar.
        /// </summary>
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public Color ForeColor { get; set; }
        public object Tag { get; set; }
        public event EventHandler Click;
        internal virtual ToolStripItem CriarItem() => new ToolStripLabel(text);
        internal ToolStripItem Item()
        {
            if (ToolItem == null)
            {
                ToolItem = CriarItem();
                ToolItem.Visible = Visible;
                ToolItem.Enabled = Enabled;
                ToolItem.Click += (s, e) => Click?.Invoke(this, e);
            }
            return ToolItem;
        }
    }

    public class ButtonItem : BaseItem
    {
        public ButtonItem() { }
        public ButtonItem(string name, string text) { Name = name; Text = text; }
        public eButtonStyle ButtonStyle { get; set; }
        public Image Image { get; set; }
        public Size ImageFixedSize { get; set; }
        internal override ToolStripItem CriarItem() => new ToolStripButton(Text, Image);
    }

    public class LabelItem : BaseItem { }

    public class CheckBoxItem : BaseItem
    {
        /// <summary>
        /// Read only when the button is made, so a user's click never shows up here, unlike
        /// DotNetBar, where Checked follows the clicks.
        /// </summary>
        public bool Checked { get; set; }
        internal override ToolStripItem CriarItem() => new ToolStripButton(Text) { CheckOnClick = true, Checked = Checked };
    }

    public class TextBoxItem : BaseItem
    {
        public HorizontalAlignment TextAlign { get; set; }
        public int TextBoxWidth { get; set; } = 100;
        public Color WatermarkColor { get; set; }
        public TextBox TextBox => ((ToolStripTextBox)Item()).TextBox;
        public void Focus() => TextBox.Focus();
        public override string Text { get => ToolItem?.Text ?? base.Text; set => base.Text = value; }
        internal override ToolStripItem CriarItem() => new ToolStripTextBox { Text = base.Text, Width = TextBoxWidth };
    }

    public class ControlContainerItem : BaseItem
    {
        public bool AllowItemResize { get; set; }
        public Control Control { get; set; }
        public eMenuVisibility MenuVisibility { get; set; }
        internal override ToolStripItem CriarItem() => Control == null ? new ToolStripLabel() : (ToolStripItem)new ToolStripControlHost(Control);
    }

    public class SubItemsCollection : List<BaseItem>
    {
        private readonly Bar owner;
        internal SubItemsCollection(Bar owner) { this.owner = owner; }
        /// <summary>
        /// Only Add puts an item on the toolbar; the inherited Remove and Clear leave it shown,
        /// unlike DotNetBar, which takes it off.
        /// </summary>
        public new void Add(BaseItem item) { base.Add(item); owner.Mostrar(item); }
        public void AddRange(BaseItem[] items) { foreach (var i in items) Add(i); }
    }

    /// <summary>Toolbar: a ToolStrip.</summary>
    public class Bar : ToolStrip, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public Bar() { Items = new SubItemsCollection(this); }
        public new SubItemsCollection Items { get; }
        internal void Mostrar(BaseItem item)
        {
            if (item.BeginGroup && base.Items.Count > 0) base.Items.Add(new ToolStripSeparator());
            base.Items.Add(item.Item());
        }
        /// <summary>
        /// These docking and customising options are only kept; the bar never docks, floats,
        /// auto-hides or customises by them as a DotNetBar bar does.
        /// </summary>
        public bool AutoCreateCaptionMenu { get; set; }
        public bool CanAutoHide { get; set; }
        public bool CanCustomize { get; set; }
        public bool CanDockBottom { get; set; }
        public bool CanDockLeft { get; set; }
        public bool CanDockRight { get; set; }
        public bool CanDockTab { get; set; }
        public bool CanDockTop { get; set; }
        public bool CanMove { get; set; }
        public bool CanReorderTabs { get; set; }
        public bool CanUndock { get; set; }
        public ColorScheme ColorScheme { get; } = new ColorScheme();
        public int DockLine { get; set; }
        public eDockSide DockSide { get; set; }
        public eTabStripAlignment DockTabAlignment { get; set; }
        public bool RoundCorners { get; set; }
        public bool ShowToolTips { get => ShowItemToolTips; set => ShowItemToolTips = value; }
        public new bool Stretch { get; set; }
        public eDotNetBarStyle Style { get; set; }
    }

    public class ButtonX : Button
    {
        public eButtonColor ColorTable { get; set; }
        public Size ImageFixedSize { get; set; }
        public eDotNetBarStyle Style { get; set; }
        /// <summary>
        /// Kept only: no tooltip is shown for the button, unlike DotNetBar.
        /// </summary>
        public string Tooltip { get; set; }
    }

    public class LabelX : Label
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        /// <summary>
        /// Kept only: the text is placed by Label.TextAlign, not by this value as in DotNetBar.
        /// </summary>
        public new StringAlignment TextAlignment { get; set; }
    }

    public class PanelEx : Panel
    {
        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public ItemStyle Style { get; } = new ItemStyle();
    }

    public class ExpandablePanel : PanelEx
    {
        public eCollapseDirection CollapseDirection { get; set; }
        public bool ExpandButtonVisible { get; set; }
        /// <summary>
        /// Kept only: setting it false does not collapse the panel, and no title bar with TitleText
        /// is drawn, unlike DotNetBar's ExpandablePanel.
        /// </summary>
        public bool Expanded { get; set; } = true;
        public int TitleHeight { get; set; }
        public ItemStyle TitleStyle { get; } = new ItemStyle();
        public string TitleText { get; set; }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    public class GroupPanel : GroupBox
    {
        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public ElementStyle Style { get; } = new ElementStyle();
        public ElementStyle StyleMouseDown { get; } = new ElementStyle();
        public ElementStyle StyleMouseOver { get; } = new ElementStyle();
    }

    public class TextBoxX : TextBox
    {
        public ElementStyle Border { get; } = new ElementStyle();
        public Color WatermarkColor { get; set; }
        /// <summary>
        /// Kept only: an empty box shows no watermark, unlike DotNetBar's TextBoxX.
        /// </summary>
        public string WatermarkText { get; set; }
    }
}

namespace DevComponents.DotNetBar.Metro { internal static class NamespaceMarker { } }
namespace DevComponents.Editors { internal static class NamespaceMarker { } }
