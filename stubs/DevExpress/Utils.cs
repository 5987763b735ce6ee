// Stand-in for DevExpress.Utils (appearances, image collections, tooltips, menus, SVG images): plain holders.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Trimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum Locations { Default, Left, Top, Right, Bottom }
    public enum ToolTipIconType { None, Application, Asterisk, Error, Exclamation, Hand, Information, Question, Warning, WindLogo }
    public enum ToolTipAnchor { Default, Object, Cursor }
    public enum SvgImageColorizationMode { Default, None, Full, CommonPalette }

    public partial class TextOptions
    {
        public WordWrap WordWrap { get; set; }
        public Trimming Trimming { get; set; }
        public HorzAlignment HAlignment { get; set; }
        public VertAlignment VAlignment { get; set; }
    }

    public partial class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseBorderColor { get; set; }
        public bool UseTextOptions { get; set; }
        public bool UseImage { get; set; }
    }

    public partial class AppearanceObject
    {
        public static Font DefaultFont { get; set; } = Control.DefaultFont;
        public static AppearanceObject ControlAppearance { get; } = new AppearanceObject();
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public Color BorderColor { get; set; }
        public Font Font { get; set; } = DefaultFont;
        public Image Image { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
        /// <summary>
        /// This gives a default StringFormat that ignores TextOptions. DevExpress builds the format
        /// from the appearance's text options.
        /// </summary>
        public StringFormat GetStringFormat() { return new StringFormat(); }
        /// <summary>
        /// Only the back, fore and border colors and the font are copied here. DevExpress's Assign
        /// also copies the second back color, the image, the options and the text options.
        /// </summary>
        public void Assign(AppearanceObject source)
        {
            BackColor = source.BackColor; ForeColor = source.ForeColor; BorderColor = source.BorderColor; Font = source.Font;
        }
    }

    public partial class SerializableAppearanceObject : AppearanceObject { }

    public partial class ImageCollection : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public ImageCollection() { }
        public ImageCollection(IContainer container) { container?.Add(this); }
        public ImageCollectionImages Images { get { return images ?? (images = new ImageCollectionImages(list)); } }
        ImageCollectionImages images;
        readonly ImageList list = new ImageList();
        public Size ImageSize { get { return list.ImageSize; } set { list.ImageSize = value; } }
        public ImageCollectionStreamer ImageStream { get; set; }
        public bool IsDpiAware { get; set; }
        /// <summary>
        /// The image is appended under its name here, and the index and gallery name are ignored.
        /// DevExpress inserts it at the given index.
        /// </summary>
        public void InsertGalleryImage(string name, string galleryName, Image image, int index) { list.Images.Add(name, image); }
    }

    /// <summary>The images of an ImageCollection. The streamed images of a form's resources are not kept,
    /// so naming a slot past the end fills it with blank placeholders.</summary>
    public partial class ImageCollectionImages : System.Collections.IEnumerable
    {
        readonly ImageList list;
        public ImageCollectionImages(ImageList list) { this.list = list; }
        public int Count { get { return list.Images.Count; } }
        public Image this[int index] { get { return list.Images[index]; } }
        public Image this[string key] { get { return list.Images[key]; } }
        public void Add(Image image) { list.Images.Add(image); }
        public void Add(string key, Image image) { list.Images.Add(key, image); }
        public void SetKeyName(int index, string name)
        {
            while (list.Images.Count <= index) list.Images.Add(new Bitmap(list.ImageSize.Width, list.ImageSize.Height));
            list.Images.SetKeyName(index, name);
        }
        public System.Collections.IEnumerator GetEnumerator() { return list.Images.GetEnumerator(); }
    }

    public partial class ImageCollectionStreamer
    {
        public ImageCollectionStreamer(ImageCollection owner) { }
    }

    public partial class SvgImageCollection : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        readonly Dictionary<string, Svg.SvgImage> images = new Dictionary<string, Svg.SvgImage>();
        public SvgImageCollection() { }
        public SvgImageCollection(IContainer container) { container?.Add(this); }
        public void Add(string key, Svg.SvgImage image) { images[key] = image; }
        public void Add(string key, string id) { images[key] = new Svg.SvgImage(); }
        public Svg.SvgImage this[string key] { get { images.TryGetValue(key, out var i); return i; } }
    }

    public partial class ToolTipItem
    {
        public string Text { get; set; }
    }
    public partial class ToolTipTitleItem : ToolTipItem { }

    public partial class SuperToolTip
    {
        public List<ToolTipItem> Items { get; } = new List<ToolTipItem>();
    }

    public partial class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public Control SelectedControl { get; set; }
        public object Info { get; set; }
    }
    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);

    public partial class ToolTipController : Component
    {
        public ToolTipController() { }
        public ToolTipController(IContainer container) { container?.Add(this); }
        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public ToolTipType ToolTipType { get; set; }
        public bool AllowHtmlText { get; set; }
    }
    public enum ToolTipType { Default, Standard, SuperTip, Flyout }

    public partial class KeyShortcut
    {
        public KeyShortcut() { }
        public KeyShortcut(Keys key) { Key = key; }
        public Keys Key { get; set; }
        public static KeyShortcut Empty { get; } = new KeyShortcut();
    }

    public partial class HyperlinkClickEventArgs : EventArgs
    {
        public string Text { get; set; }
        public string Link { get; set; }
    }

    public partial class CheckContextButton
    {
        public string Name { get; set; }
        public bool Checked { get; set; }
    }

    public partial class WorkspaceManager : Component
    {
        public WorkspaceManager() { }
        public WorkspaceManager(IContainer container) { container?.Add(this); }
        public Control TargetControl { get; set; }
        public object TransitionType { get; set; }
    }
}

namespace DevExpress.Utils.Svg
{
    public partial class SvgImage
    {
        /// <summary>
        /// Both factories give an empty image with zero width and height, reading no SVG.
        /// DevExpress parses the SVG from the stream or file.
        /// </summary>
        public static SvgImage FromStream(System.IO.Stream stream) { return new SvgImage(); }
        public static SvgImage FromFile(string path) { return new SvgImage(); }
        public double Width { get; set; }
        public double Height { get; set; }
    }
}

namespace DevExpress.Utils.Drawing
{
    public enum ImageLayoutMode { Default, Stretch, ZoomInside, ZoomOutside, MiddleCenter, TopLeft }
    public enum ObjectState { Normal = 0, Hot = 1, Pressed = 2, Disabled = 4, Selected = 8 }

    public partial class GraphicsCache
    {
        public GraphicsCache(Graphics g) { Graphics = g; }
        public Graphics Graphics { get; set; }
    }

    public partial class ControlGraphicsInfoArgs
    {
        public object ViewInfo { get; set; }
        public GraphicsCache Cache { get; set; }
        public Graphics Graphics { get { return Cache?.Graphics; } }
        public Rectangle Bounds { get; set; }
    }
}

namespace DevExpress.Utils.Design
{
    public enum ImageSize { Size16x16, Size32x32 }
    public enum ImageType { Colored, GrayScaled, Svg, Static, PNG, Grayscale }
    public interface ISvgPaletteProvider { System.Drawing.Color GetColor(System.Drawing.Color c); }
}

namespace DevExpress.Utils.Frames
{
    /// <summary>Plain note panel: a label that shows its text, limited by MaxRows only in name.</summary>
    public partial class NotePanel : Label
    {
        public int MaxRows { get; set; }
    }
    public partial class NotePanel8_1 : NotePanel { }
}

namespace DevExpress.Utils.Animation
{
    public partial class PushTransition { }
}
