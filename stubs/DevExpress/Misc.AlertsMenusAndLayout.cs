// Stand-in for assorted DevExpress members 009 uses (menus, images, navigator, layout, alerts, MVVM
// service registration, report format editor): plain members; registration and alerts do nothing beyond
// what is written here.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils.Menu
{
    public partial class DXMenuItemImageOptions { public Image Image { get; set; } public Image LargeImage { get; set; } public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; } }
    public partial class DXMenuItem { public DXMenuItemImageOptions ImageOptions { get; } = new DXMenuItemImageOptions(); }
    public partial class DXMenuCheckItem
    {
        public DXMenuCheckItem(string caption, bool check, Image image, EventHandler click) : base(caption, click, image) { Checked = check; }
    }
    public delegate void DXMenuItemEventHandler(object sender, DXMenuItemEventArgs e);
    public partial class DXPopupMenu
    {
        public DXPopupMenu(object owner) { }
        public event DXMenuItemEventHandler ItemClick;
    }
}

namespace DevExpress.Utils
{
    public partial class ImageCollection { public void AddImage(Image image) { Images.Add(image); } }
    public static partial class PlacementHelper
    {
        /// <summary>
        /// Vertically the size is always centred in bounds, even for Top or Bottom alignments,
        /// which DevExpress honours; only the horizontal part follows the alignment.
        /// </summary>
        public static Rectangle Arrange(Size size, Rectangle bounds, ContentAlignment alignment)
        {
            int x = bounds.X, y = bounds.Y + (bounds.Height - size.Height) / 2;
            if (alignment == ContentAlignment.MiddleRight || alignment == ContentAlignment.TopRight || alignment == ContentAlignment.BottomRight) x = bounds.Right - size.Width;
            else if (alignment == ContentAlignment.MiddleCenter || alignment == ContentAlignment.TopCenter || alignment == ContentAlignment.BottomCenter) x = bounds.X + (bounds.Width - size.Width) / 2;
            return new Rectangle(new Point(x, y), size);
        }
    }
}

namespace DevExpress.Utils.Drawing
{
    public partial class GraphicsCache { public void DrawImageUnscaled(Image image, Rectangle location) { Graphics?.DrawImageUnscaled(image, location); } }
}

namespace DevExpress.Images
{
    public partial class ImageResourceCache
    {
        /// <summary>
        /// Returns a blank bitmap of the asked size and ignores id and palette, where DevExpress
        /// renders the gallery's SVG image.
        /// </summary>
        public Image GetSvgImageById(string id, DevExpress.Utils.Design.ISvgPaletteProvider palette, int width, int height) { return new Bitmap(width, height); }
    }
}

namespace DevExpress.XtraEditors
{
    public partial class NavigatorButtonsBase
    {
        public NavigatorButtonBase First { get; } = new NavigatorButtonBase();
        public NavigatorButtonBase Last { get; } = new NavigatorButtonBase();
        public NavigatorButtonBase NextPage { get; } = new NavigatorButtonBase();
        public NavigatorButtonBase PrevPage { get; } = new NavigatorButtonBase();
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public enum ExportMode { Default, Value, DisplayText }
    public partial class RepositoryItem { public ExportMode ExportMode { get; set; } }
    public partial class RepositoryItemHyperLinkEdit { public bool StartLinkOnClickingEmptySpace { get; set; } }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public partial class DXErrorProvider { public void ClearErrors() { Clear(); } }
}

namespace DevExpress.Dialogs.Core.Items
{
    public partial interface IShellObject { bool CanRename { get; } }
    public partial class ShellObject { public bool CanRename { get { return false; } } }
}

namespace DevExpress.XtraLayout
{
    public partial class LayoutControl
    {
        public Control GetControlByName(string name) { var c = Controls.Find(name, true); return c.Length > 0 ? c[0] : null; }
        /// <summary>
        /// The item is always appended to the root group and baseItem and insertType are ignored,
        /// while DevExpress places it relative to baseItem.
        /// </summary>
        public LayoutControlItem AddItem(string text, Control control, BaseLayoutItem baseItem, DevExpress.XtraLayout.Utils.InsertType insertType)
        {
            Controls.Add(control);
            var item = new LayoutControlItem { Text = text, Control = control };
            Root.Items.Add(item);
            return item;
        }
        /// <summary>
        /// These exports write nothing in this stub, unlike DevExpress, which saves the layout to
        /// the file in that format.
        /// </summary>
        public void ExportToHtml(string path) { }
        public void ExportToMht(string path) { }
        public void ExportToRtf(string path) { }
        public void ExportToText(string path) { }
        public void ExportToXls(string path) { }
        public void ExportToXlsx(string path) { }
    }
    public partial class LayoutControlItem
    {
        public ContentAlignment ControlAlignment { get; set; }
        public string ParentName { get; set; }
        public bool StartNewLine { get; set; }
        public bool TrimClientAreaToControl { get; set; }
    }
}

namespace DevExpress.XtraPivotGrid
{
    public partial class PivotGridControl
    {
        /// <summary>
        /// None of these exports writes a file here; DevExpress saves the grid to the path in the
        /// named format.
        /// </summary>
        public void ExportToCsv(string path) { }
        public void ExportToHtml(string path) { }
        public void ExportToImage(string path) { }
        public void ExportToMht(string path) { }
        public void ExportToPdf(string path) { }
        public void ExportToRtf(string path) { }
        public void ExportToText(string path) { }
        public void ExportToXls(string path) { }
    }
}

namespace DevExpress.XtraBars
{
    public enum PopupShowMode { Default, Classic, Inplace }
}

namespace DevExpress.XtraBars.Ribbon
{
    public partial class RibbonControl { public DevExpress.XtraBars.PopupShowMode PopupShowMode { get; set; } }
}

namespace DevExpress.XtraBars.Alerter
{
    public enum AlertFormShowingEffect { FadeIn, SlideHorizontal, SlideVertical, MoveHorizontal, MoveVertical }
    public partial class AlertInfo { public string Caption { get; set; } public string Text { get; set; } public object Tag { get; set; } }
    public partial class AlertClickEventArgs : EventArgs { public AlertInfo Info { get; set; } = new AlertInfo(); }
    public delegate void AlertClickEventHandler(object sender, AlertClickEventArgs e);
    public partial class AlertFormClosingEventArgs : CancelEventArgs { }
    public delegate void AlertFormClosingEventHandler(object sender, AlertFormClosingEventArgs e);
    public partial class AlertFormCore : Form { }
    /// <summary>Desktop alerts: shown as a small topmost form that closes after AutoFormDelay.</summary>
    public partial class AlertControl : Component
    {
        public AlertControl() { }
        public AlertControl(IContainer container) { container?.Add(this); }
        public AlertFormShowingEffect FormShowingEffect { get; set; }
        public int AutoFormDelay { get; set; } = 5000;
        public bool AutoHeight { get; set; }
        public bool ShowToolTips { get; set; }
        public bool AllowHotTrack { get; set; } = true;
        public System.Collections.Generic.List<AlertFormCore> AlertFormList { get; } = new System.Collections.Generic.List<AlertFormCore>();
        public event AlertClickEventHandler AlertClick;
        public event AlertFormClosingEventHandler FormClosing;
        public void Show(Form owner, string caption, string text) { Show(owner, caption, text, null); }
        /// <summary>
        /// The image, owner and FormShowingEffect are not used, and the form always opens at the
        /// primary screen's lower right; DevExpress shows the image and plays the effect.
        /// </summary>
        public void Show(Form owner, string caption, string text, Image image)
        {
            var f = new AlertFormCore { Text = caption, TopMost = true, ShowInTaskbar = false, Size = new Size(320, 120), StartPosition = FormStartPosition.Manual, FormBorderStyle = FormBorderStyle.FixedToolWindow };
            var l = new Label { Text = text, Dock = DockStyle.Fill };
            l.Click += (s, e) => AlertClick?.Invoke(this, new AlertClickEventArgs { Info = new AlertInfo { Caption = caption, Text = text } });
            f.Controls.Add(l);
            var wa = Screen.PrimaryScreen.WorkingArea;
            f.Location = new Point(wa.Right - f.Width, wa.Bottom - f.Height);
            var t = new Timer { Interval = Math.Max(1, AutoFormDelay) };
            t.Tick += (s, e) => { t.Dispose(); f.Close(); };
            f.FormClosing += (s, e) => { var args = new AlertFormClosingEventArgs(); FormClosing?.Invoke(this, args); e.Cancel = args.Cancel; };
            f.FormClosed += (s, e) => AlertFormList.Remove(f);
            AlertFormList.Add(f);
            f.Show();
            t.Start();
        }
    }
}

namespace DevExpress.Utils.MVVM
{
    /// <summary>MVVM service registration: the stand-in has no MVVM services; registering does nothing.</summary>
    public partial class MVVMContext : Component
    {
        public static void RegisterXtraMessageBoxService() { }
        public static void RegisterXtraDialogService() { }
        public static void RegisterFolderBrowserDialogService() { }
        public static void RegisterCompactSkinnableFolderBrowserDialogService() { }
        public static void RegisterOpenFileDialogService() { }
        public static void RegisterSaveFileDialogService() { }
        public static void RegisterSkinnableOpenFileDialogService() { }
        public static void RegisterSkinnableSaveFileDialogService() { }
    }
}
namespace DevExpress.Utils.MVVM.Services { }
namespace DevExpress.Utils.MVVM.UI { }

namespace DevExpress.XtraReports.Design
{
    /// <summary>The report format-string editor: a form that edits FormatString as text.</summary>
    public partial class XRFormatStringEditorForm : Form
    {
        readonly TextBox box = new TextBox { Dock = DockStyle.Top };
        public XRFormatStringEditorForm() { Controls.Add(box); }
        public XRFormatStringEditorForm(string formatString, object site, object categories) : this() { box.Text = formatString; }
        public string EditValue { get { return box.Text; } }
        public string CategoryName { get; set; } = "General";
    }
}

namespace DevExpress.XtraBars
{
    public partial class ShortcutItemClickEventArgs : CancelEventArgs { public BarItem Item { get; set; } }
    public delegate void ShortcutItemClickEventHandler(object sender, ShortcutItemClickEventArgs e);
    public partial class BarManager { public event ShortcutItemClickEventHandler ShortcutItemClick; }
}

namespace DevExpress.XtraTab
{
    public partial class XtraTabPageCollection { public XtraTabPage Add() { return Add(""); } }
}

namespace DevExpress.Utils
{
    public partial class ImageCollection { public ImageCollection(bool useDisposing) { } }
}

namespace DevExpress.XtraEditors.Repository
{
    public partial class RepositoryItemCollection
    {
        /// <summary>The repository item with this name, or null.</summary>
        public RepositoryItem this[string name] { get { return Find(i => i.Name == name); } }
    }
}
