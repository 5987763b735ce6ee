// Stand-in for DevExpress.XtraEditors data editors (BaseEdit, TextEdit, MemoEdit, ComboBoxEdit, CheckEdit, ...):
// each editor hosts the nearest plain WinForms control and keeps EditValue in step with it.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>A tip shown on hover over a control and the controls it hosts, also when its window is not active.</summary>
    sealed class HoverTip : System.Windows.Forms.ToolTip
    {
        readonly Control owner;
        public HoverTip(Control owner) { ShowAlways = true; this.owner = owner; owner.Disposed += (s, e) => Dispose(); }
        public string Text { get { return GetToolTip(owner); } set { Set(owner, value); } }
        void Set(Control c, string text) { SetToolTip(c, text); foreach (Control child in c.Controls) Set(child, text); }
    }

    public partial class BaseControl : Control
    {
        HoverTip tip;
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        /// <summary>Shown on hover over the editor and the control it hosts.</summary>
        public string ToolTip { get { return tip?.Text; } set { (tip = tip ?? new HoverTip(this)).Text = value; } }
        public string ToolTipTitle { get; set; }
        public ToolTipIconType ToolTipIconType { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public ToolTipController ToolTipController { get; set; }
        public object MenuManager { get; set; }
    }

    public partial class BaseEdit : BaseControl
    {
        object editValue;
        public BaseEdit() { Size = new Size(100, 20); }
        public RepositoryItem Properties { get { return PropertiesCore; } }
        protected virtual RepositoryItem PropertiesCore { get; } = new RepositoryItem();
        public virtual object EditValue
        {
            get { return editValue; }
            set { if (Equals(editValue, value)) return; editValue = value; OnEditValueChanged(); }
        }
        /// <summary>
        /// Nothing here sets IsModified when the user edits, so it keeps its last assigned value;
        /// in DevExpress typing into the editor sets it to true.
        /// </summary>
        public bool IsModified { get; set; }
        /// <summary>
        /// Only stored in Properties: the hosted control is not made read-only, so the user can
        /// still type or tick it; DevExpress blocks user edits of a read-only editor.
        /// </summary>
        public bool ReadOnly { get { return Properties.ReadOnly; } set { Properties.ReadOnly = value; } }
        public string ErrorText { get; set; }
        public BorderStyles BorderStyle { get; set; }
        public event EventHandler EditValueChanged;
        /// <summary>
        /// CustomDisplayText and Closed are never raised by this stub, and ButtonClick only through
        /// ButtonEdit.PerformClick; DevExpress raises them when formatting the display text,
        /// closing a popup and pressing an editor button.
        /// </summary>
        public event CustomDisplayTextEventHandler CustomDisplayText;
        public event ButtonPressedEventHandler ButtonClick;
        public event EventHandler Closed;
        protected virtual void OnEditValueChanged() { EditValueChanged?.Invoke(this, EventArgs.Empty); }
        protected void RaiseButtonClick(EditorButton button) { ButtonClick?.Invoke(this, new ButtonPressedEventArgs(button)); }
        public virtual void SelectAll() { }
        public virtual void Reset() { EditValue = null; }

        /// <summary>Adds the hosted WinForms control, filling the editor.</summary>
        protected T Host<T>(T inner) where T : Control
        {
            inner.Dock = DockStyle.Fill;
            inner.KeyDown += (s, e) => OnKeyDown(e);
            inner.KeyUp += (s, e) => OnKeyUp(e);
            inner.KeyPress += (s, e) => OnKeyPress(e);
            inner.Enter += (s, e) => OnEnter(e);
            inner.Leave += (s, e) => OnLeave(e);
            inner.Click += (s, e) => OnClick(e);
            inner.DoubleClick += (s, e) => OnDoubleClick(e);
            inner.MouseUp += (s, e) => OnMouseUp(e);
            Controls.Add(inner);
            return inner;
        }
    }

    public partial class TextEdit : BaseEdit
    {
        bool syncing;
        public TextEdit()
        {
            MaskBox = Host(CreateTextBox());
            Properties.Box = MaskBox;
            MaskBox.TextChanged += (s, e) =>
            {
                if (syncing) return;
                syncing = true;
                try { base.EditValue = MaskBox.Text; OnTextChanged(e); } finally { syncing = false; }
            };
        }
        protected virtual TextBox CreateTextBox() { return new TextBox(); }
        /// <summary>The hosted TextBox.</summary>
        public TextBox MaskBox { get; }
        public new RepositoryItemTextEdit Properties { get { return (RepositoryItemTextEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemTextEdit();
        public override string Text { get { return MaskBox.Text; } set { MaskBox.Text = value; } }
        public override object EditValue
        {
            get { return base.EditValue; }
            set
            {
                base.EditValue = value;
                if (!syncing) { syncing = true; try { MaskBox.Text = value == null ? "" : Convert.ToString(value); } finally { syncing = false; } }
            }
        }
        public int SelectionStart { get { return MaskBox.SelectionStart; } set { MaskBox.SelectionStart = value; } }
        public int SelectionLength { get { return MaskBox.SelectionLength; } set { MaskBox.SelectionLength = value; } }
        public string SelectedText { get { return MaskBox.SelectedText; } set { MaskBox.SelectedText = value; } }
        public override void SelectAll() { MaskBox.SelectAll(); }
        public void Select(int start, int length) { MaskBox.Select(start, length); }
        public void ScrollToCaret() { MaskBox.ScrollToCaret(); }
        public void Paste(string text) { MaskBox.Paste(text); }
        public void Copy() { MaskBox.Copy(); }
        public void Cut() { MaskBox.Cut(); }
        public void Paste() { MaskBox.Paste(); }
        public void DeselectAll() { MaskBox.DeselectAll(); }
        public bool CanUndo { get { return MaskBox.CanUndo; } }
        public void Undo() { MaskBox.Undo(); }
    }

    public partial class MemoEdit : TextEdit
    {
        protected override TextBox CreateTextBox() { return new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, WordWrap = true }; }
        public new RepositoryItemMemoEdit Properties { get { return (RepositoryItemMemoEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemMemoEdit();
        public string[] Lines { get { return MaskBox.Lines; } set { MaskBox.Lines = value; } }
    }

    public partial class ButtonEdit : TextEdit
    {
        public new RepositoryItemButtonEdit Properties { get { return (RepositoryItemButtonEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemButtonEdit();
        public void PerformClick(EditorButton button) { RaiseButtonClick(button); }
    }

    public partial class PopupBaseEdit : ButtonEdit
    {
        /// <summary>
        /// Does nothing here, so DateEdit, CalcEdit, lookups and the other popup editors open no
        /// drop-down, and Popup and CloseUp are never raised; in DevExpress it opens the editor's
        /// popup window.
        /// </summary>
        public virtual void ShowPopup() { }
        public event EventHandler Popup;
        public event CloseUpEventHandler CloseUp;
    }

    public partial class ComboBoxEdit : PopupBaseEdit
    {
        public new RepositoryItemComboBox Properties { get { return (RepositoryItemComboBox)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemComboBox();
        public int SelectedIndex
        {
            get { return Properties.Items.IndexOf(SelectedItem); }
            set
            {
                if (value >= 0 && value < Properties.Items.Count) SelectedItem = Properties.Items[value]; else SelectedItem = null;
            }
        }
        public object SelectedItem
        {
            get { int i = Properties.Items.IndexOf(EditValue); return i >= 0 ? Properties.Items[i] : (Properties.Items.Contains(Text) ? Text : null); }
            set { int old = SelectedIndex; EditValue = value; if (SelectedIndex != old) { SelectedIndexChanged?.Invoke(this, EventArgs.Empty); SelectedValueChanged?.Invoke(this, EventArgs.Empty); } }
        }
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;
        public override void ShowPopup()
        {
            var menu = new ContextMenuStrip();
            foreach (var item in Properties.Items) { var it = item; menu.Items.Add(Convert.ToString(it), null, (s, e) => SelectedItem = it); }
            menu.Show(this, new Point(0, Height));
        }
        /// <summary>
        /// The list here is a context menu opened by double-click; DevExpress shows a drop-down
        /// list from the editor's button, and this stub has no such button.
        /// </summary>
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); if (!ReadOnly) ShowPopup(); }
    }

    public partial class ImageComboBoxEdit : ComboBoxEdit { }

    public partial class CheckedComboBoxEdit : PopupBaseEdit
    {
        public new RepositoryItemCheckedComboBoxEdit Properties { get { return (RepositoryItemCheckedComboBoxEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemCheckedComboBoxEdit();
    }

    public partial class LookUpEditBase : PopupBaseEdit { }

    public partial class LookUpEdit : LookUpEditBase
    {
        public new RepositoryItemLookUpEdit Properties { get { return (RepositoryItemLookUpEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemLookUpEdit();
    }

    public partial class SpinEdit : ButtonEdit
    {
        public new RepositoryItemSpinEdit Properties { get { return (RepositoryItemSpinEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemSpinEdit();
        public decimal Value
        {
            get { decimal d; return decimal.TryParse(Text, out d) ? d : 0m; }
            set { EditValue = value; }
        }
    }

    public partial class CalcEdit : PopupBaseEdit
    {
        public decimal Value
        {
            get { decimal d; return decimal.TryParse(Text, out d) ? d : 0m; }
            set { EditValue = value; }
        }
    }

    public partial class DateEdit : PopupBaseEdit
    {
        public DateTime DateTime
        {
            get { DateTime d; return EditValue is DateTime dt ? dt : DateTime.TryParse(Text, out d) ? d : DateTime.MinValue; }
            set { EditValue = value; }
        }
    }

    public partial class HyperLinkEdit : ButtonEdit
    {
        public event OpenLinkEventHandler OpenLink;
    }

    public partial class CheckEdit : BaseEdit
    {
        public CheckEdit()
        {
            Box = Host(new CheckBox());
            Box.CheckedChanged += (s, e) => { if (Box.Checked) ClearGroup(); base.EditValue = Box.Checked; CheckedChanged?.Invoke(this, e); CheckStateChanged?.Invoke(this, e); };
            Box.Click += (s, e) => { if (!Box.AutoCheck) Box.Checked = true; };
            base.EditValue = false;
        }
        /// <summary>Check edits with one RadioGroupIndex in one container are exclusive: ticking one clears the others.</summary>
        void ClearGroup()
        {
            if (Properties.RadioGroupIndex < 0 || Parent == null) return;
            foreach (Control c in Parent.Controls)
                if (c != this && c is CheckEdit other && other.Properties.RadioGroupIndex == Properties.RadioGroupIndex) other.Checked = false;
        }
        /// <summary>The caption as shown: without its simple markup where AllowHtmlDraw is on.</summary>
        string Shown(string caption) { return Properties.AllowHtmlDraw == DefaultBoolean.True ? LabelControl.PlainText(caption) : caption; }
        /// <summary>The hosted CheckBox.</summary>
        protected CheckBox Box { get; }
        public new RepositoryItemCheckEdit Properties { get { return (RepositoryItemCheckEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemCheckEdit();
        public bool Checked { get { return Box.Checked; } set { Box.Checked = value; } }
        public CheckState CheckState { get { return Box.CheckState; } set { Box.CheckState = value; } }
        public override string Text { get { return Properties.Caption ?? ""; } set { Properties.Caption = value; Box.Text = Shown(value); } }
        public override object EditValue
        {
            get { return base.EditValue; }
            set { base.EditValue = value; Box.Checked = value is bool b ? b : value != null && value != DBNull.Value && Convert.ToBoolean(value); }
        }
        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            if (Properties.Caption != null) Box.Text = Shown(Properties.Caption);
            if (Properties.CheckStyle == CheckStyles.Radio) Box.Appearance = Appearance.Normal;
            // A ticked one stays ticked when clicked again, as a radio button does.
            if (Properties.RadioGroupIndex >= 0) Box.AutoCheck = false;
        }
    }

    public partial class ToggleSwitch : CheckEdit
    {
        public new RepositoryItemToggleSwitch Properties { get { return (RepositoryItemToggleSwitch)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemToggleSwitch();
        public bool IsOn { get { return Checked; } set { Checked = value; } }
    }

    public partial class RadioGroup : BaseEdit
    {
        readonly FlowLayoutPanel panel;
        int selectedIndex = -1;
        public RadioGroup() { panel = Host(new FlowLayoutPanel()); }
        public new RepositoryItemRadioGroup Properties { get { return (RepositoryItemRadioGroup)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemRadioGroup();
        public int SelectedIndex
        {
            get { return selectedIndex; }
            set
            {
                if (selectedIndex == value) return;
                selectedIndex = value;
                base.EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value].Value : null;
                if (value >= 0 && value < panel.Controls.Count) ((RadioButton)panel.Controls[value]).Checked = true;
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        public override object EditValue
        {
            get { return base.EditValue; }
            set { SelectedIndex = Properties.Items.FindIndex(i => Equals(i.Value, value)); base.EditValue = value; }
        }
        public event EventHandler SelectedIndexChanged;
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            panel.Controls.Clear();
            for (int i = 0; i < Properties.Items.Count; i++)
            {
                int index = i;
                var rb = new RadioButton { Text = Properties.Items[i].Description, AutoSize = true, Checked = i == selectedIndex };
                rb.CheckedChanged += (s, e) => { if (rb.Checked) SelectedIndex = index; };
                panel.Controls.Add(rb);
            }
        }
    }

    public partial class PictureEdit : BaseEdit
    {
        readonly PictureBox box;
        public PictureEdit() { box = Host(new PictureBox { SizeMode = PictureBoxSizeMode.Zoom }); }
        public new RepositoryItemPictureEdit Properties { get { return (RepositoryItemPictureEdit)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemPictureEdit();
        public Image Image { get { return box.Image; } set { base.EditValue = value; box.Image = value; } }
        public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; }
        public override object EditValue
        {
            get { return base.EditValue; }
            set
            {
                base.EditValue = value;
                if (value is Image img) box.Image = img;
                else if (value is byte[] bytes && bytes.Length > 0) box.Image = Image.FromStream(new System.IO.MemoryStream(bytes));
                else box.Image = null;
            }
        }
    }

    public partial class BaseProgressBarControl : BaseEdit
    {
        protected readonly ProgressBar Bar;
        public BaseProgressBarControl() { Bar = Host(new ProgressBar()); }
    }

    public partial class ProgressBarControl : BaseProgressBarControl
    {
        public new RepositoryItemProgressBar Properties { get { return (RepositoryItemProgressBar)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemProgressBar();
        /// <summary>
        /// Clamped to the hosted bar's own range, which stays at the ProgressBar default of 0 to
        /// 100 because Properties.Minimum, Maximum and Step are never copied to it; DevExpress
        /// bounds Position and steps by those Properties.
        /// </summary>
        public int Position { get { return Bar.Value; } set { Bar.Value = Math.Max(Bar.Minimum, Math.Min(Bar.Maximum, value)); } }
        public void Increment(int value) { Position += value; }
        public void PerformStep() { Bar.PerformStep(); }
    }

    public partial class MarqueeProgressBarControl : BaseProgressBarControl
    {
        public MarqueeProgressBarControl() { Bar.Style = ProgressBarStyle.Marquee; }
        public new RepositoryItemMarqueeProgressBar Properties { get { return (RepositoryItemMarqueeProgressBar)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemMarqueeProgressBar();
    }

    public partial class SearchControl : ButtonEdit
    {
        public new RepositoryItemSearchControl Properties { get { return (RepositoryItemSearchControl)PropertiesCore; } }
        protected override RepositoryItem PropertiesCore { get; } = new RepositoryItemSearchControl();
        /// <summary>
        /// Only stored: typing does not filter the client's rows, as the DevExpress search control
        /// does.
        /// </summary>
        public object Client { get { return Properties.Client; } set { Properties.Client = value; } }
    }

    public partial class FontEdit : ComboBoxEdit { }
    public partial class ColorEdit : PopupBaseEdit { public Color Color { get; set; } }
}
