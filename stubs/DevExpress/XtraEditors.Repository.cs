// Stand-in for DevExpress.XtraEditors.Repository (editor settings objects, "Properties" of editors): plain holders.
using System;
using System.ComponentModel;
using System.Drawing;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Repository
{
    public partial class RepositoryItem : Component, ISupportInitialize
    {
        /// <summary>
        /// Empty here, so designer calls have no effect; in DevExpress they suspend updates of the
        /// item until EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
        public string Name { get; set; }
        public bool AutoHeight { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocused { get; set; } = true;
        public DefaultBoolean AllowHtmlDraw { get; set; }
        public string NullText { get; set; }
        public string NullValuePrompt { get; set; }
        public object Tag { get; set; }
        public BorderStyles BorderStyle { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new LookAndFeel.UserLookAndFeel();
        /// <summary>
        /// These events are separate from the same-named events of BaseEdit, and nothing here
        /// raises them; in DevExpress an editor's EditValueChanged, ButtonClick and
        /// CustomDisplayText handlers attach to its Properties, so both places see one event.
        /// </summary>
        public event EventHandler EditValueChanged;
        public event ButtonPressedEventHandler ButtonClick;
        public event CustomDisplayTextEventHandler CustomDisplayText;
        public void BeginUpdate() { }
        public void EndUpdate() { }
        public virtual BaseEdit CreateEditor() { return new TextEdit(); }
    }

    public partial class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; }
    }

    public partial class MaskProperties
    {
        public string EditMask { get; set; }
        public Mask.MaskType MaskType { get; set; }
        public bool UseMaskAsDisplayFormat { get; set; }
    }

    public partial class RepositoryItemTextEdit : RepositoryItem
    {
        public MaskProperties Mask { get; } = new MaskProperties();
        /// <summary>
        /// MaxLength, CharacterCasing, AllowNullInput and Mask are only stored, unlike
        /// UseSystemPasswordChar, which reaches the editor's TextBox; in DevExpress they limit and
        /// shape what the user can type.
        /// </summary>
        public int MaxLength { get; set; }
        public bool AllowNullInput { get; set; }
        bool useSystemPasswordChar;
        public bool UseSystemPasswordChar { get { return useSystemPasswordChar; } set { useSystemPasswordChar = value; if (Box != null) Box.UseSystemPasswordChar = value; } }
        /// <summary>The text box of the editor that owns these settings.</summary>
        internal System.Windows.Forms.TextBox Box { get; set; }
        public System.Windows.Forms.CharacterCasing CharacterCasing { get; set; }
        public bool AutoComplete { get; set; }
        public object ContextMenuStrip { get; set; }
        public override BaseEdit CreateEditor() { return new TextEdit(); }
    }

    public partial class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        public bool WordWrap { get; set; } = true;
        public System.Windows.Forms.ScrollBars ScrollBars { get; set; }
        public int LinesCount { get; set; }
        public override BaseEdit CreateEditor() { return new MemoEdit(); }
    }

    public partial class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public TextEditStyles TextEditStyle { get; set; }
        public override BaseEdit CreateEditor() { return new ButtonEdit(); }
    }

    public partial class RepositoryItemPopupBase : RepositoryItemButtonEdit
    {
        public bool PopupSizeable { get; set; }
        public ShowDropDown ShowDropDown { get; set; }
    }

    public partial class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        public bool Sorted { get; set; }
        /// <summary>
        /// Never raised here, and ComboBoxEdit raises only its own SelectedIndexChanged, so
        /// handlers added here miss the selection changes that DevExpress reports through them.
        /// </summary>
        public event EventHandler SelectedIndexChanged;
        public override BaseEdit CreateEditor() { return new ComboBoxEdit(); }
    }

    public partial class RepositoryItemImageComboBox : RepositoryItemComboBox
    {
        public object LargeImages { get; set; }
    }

    public partial class RepositoryItemCheckedComboBoxEdit : RepositoryItemPopupBase
    {
        public CheckedListBoxItemCollection Items { get; } = new CheckedListBoxItemCollection();
        public object DataSource { get; set; }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public override BaseEdit CreateEditor() { return new CheckedComboBoxEdit(); }
    }

    public partial class RepositoryItemLookUpEditBase : RepositoryItemPopupBase
    {
        public object DataSource { get; set; }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
    }

    public partial class RepositoryItemLookUpEdit : RepositoryItemLookUpEditBase
    {
        public override BaseEdit CreateEditor() { return new LookUpEdit(); }
    }

    public partial class RepositoryItemGridLookUpEdit : RepositoryItemLookUpEditBase
    {
        public object PopupView { get; set; }
    }

    public partial class RepositoryItemSearchLookUpEdit : RepositoryItemGridLookUpEdit { }

    public partial class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public decimal MinValue { get; set; }
        public decimal MaxValue { get; set; }
        public decimal Increment { get; set; } = 1m;
        public bool IsFloatValue { get; set; } = true;
        public override BaseEdit CreateEditor() { return new SpinEdit(); }
    }

    public partial class RepositoryItemHyperLinkEdit : RepositoryItemButtonEdit
    {
        public bool SingleClick { get; set; }
        public event OpenLinkEventHandler OpenLink;
        public override BaseEdit CreateEditor() { return new HyperLinkEdit(); }
    }

    public partial class RepositoryItemCheckEdit : RepositoryItem
    {
        public string Caption { get; set; }
        public CheckStyles CheckStyle { get; set; }
        public int RadioGroupIndex { get; set; } = -1;
        public bool AllowGrayed { get; set; }
        public event EventHandler CheckedChanged;
        public override BaseEdit CreateEditor() { return new CheckEdit(); }
    }

    public partial class RepositoryItemToggleSwitch : RepositoryItemCheckEdit
    {
        public string OnText { get; set; } = "On";
        public string OffText { get; set; } = "Off";
        public override BaseEdit CreateEditor() { return new ToggleSwitch(); }
    }

    public partial class RepositoryItemRadioGroup : RepositoryItem
    {
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
        public int Columns { get; set; }
        public override BaseEdit CreateEditor() { return new RadioGroup(); }
    }

    public partial class RepositoryItemPictureEdit : RepositoryItem
    {
        public PictureSizeMode SizeMode { get; set; }
        public bool ShowMenu { get; set; } = true;
        public CameraMenuItemVisibility ShowCameraMenuItem { get; set; }
        public DefaultBoolean AllowZoomOnMouseWheel { get; set; }
        public DefaultBoolean AllowScrollOnMouseWheel { get; set; }
        public System.Drawing.Drawing2D.InterpolationMode PictureInterpolationMode { get; set; }
        public DevExpress.XtraEditors.Controls.PictureAlignmentHolder PictureAlignmentHolder { get; set; }
        public override BaseEdit CreateEditor() { return new PictureEdit(); }
    }

    public partial class RepositoryItemBaseProgressBar : RepositoryItem
    {
        public int Minimum { get; set; }
        public int Maximum { get; set; } = 100;
    }

    public partial class RepositoryItemProgressBar : RepositoryItemBaseProgressBar
    {
        public int Step { get; set; } = 10;
        public override BaseEdit CreateEditor() { return new ProgressBarControl(); }
    }

    public partial class RepositoryItemMarqueeProgressBar : RepositoryItemBaseProgressBar
    {
        public int MarqueeAnimationSpeed { get; set; } = 100;
        public bool Stopped { get; set; }
        public override BaseEdit CreateEditor() { return new MarqueeProgressBarControl(); }
    }

    public partial class RepositoryItemSearchControl : RepositoryItemButtonEdit
    {
        public object Client { get; set; }
        public bool ShowClearButton { get; set; }
        public int FindDelay { get; set; }
    }

    public partial class RepositoryItemFontEdit : RepositoryItemComboBox { }

    public partial class ClearButton : EditorButton
    {
        public ClearButton() : base(ButtonPredefines.Clear) { }
    }
    public partial class SearchButton : EditorButton
    {
        public SearchButton() : base(ButtonPredefines.Search) { }
    }

    public partial class RepositoryItemCollection : System.Collections.Generic.List<RepositoryItem>
    {
        public void AddRange(params RepositoryItem[] items) { base.AddRange(items); }
    }

    public partial class PersistentRepository : Component
    {
        public PersistentRepository() { }
        public PersistentRepository(IContainer container) { container?.Add(this); }
        public RepositoryItemCollection Items { get; } = new RepositoryItemCollection();
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public partial class PictureAlignmentHolder { }
}

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, Custom, TimeSpan, TimeSpanAdvancingCaret }
}
