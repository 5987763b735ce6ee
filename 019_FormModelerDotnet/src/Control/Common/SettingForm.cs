/*
 * Shows a settings dialog that loads default formwork sizes and two lists of width and height
 * sizes in use from application settings, lets the user change them, and writes them back. The
 * constructor fills the controls from Settings.Default through InitControl. For the TRIAL type it
 * then locks the size pickers to fixed indices. OK and the Return key run the same save: every
 * field goes to Settings.Default, each checked list is encoded as "1"/"0" flags joined by
 * "!brbr!", Save is called and DialogResult becomes OK. Choosing a default euro width or height
 * checks and disables the matching list entry, so the chosen default is marked as in use.
 */
using DevExpress.XtraEditors;
using FormModeler_Dotnet.Properties;
using System;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace FormModeler_Dotnet.Control.Common
{
    /// <summary>
    /// Hands the entered values back through Settings.Default and the public result string, and
    /// keeps a single open instance in the static form field.
    /// </summary>
    public class SettingForm : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// Compared with the constructor's type argument; only TRIAL changes behaviour, by locking
        /// the size controls.
        /// </summary>
        private const int TRIAL = 1;
        private const int PRICE = 0;

        private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.GroupControl groupControl1;
        private DevExpress.XtraEditors.SimpleButton Cancel_btn;
        private DevExpress.XtraEditors.SimpleButton Ok_btn;
        private DevExpress.XtraEditors.TextEdit te_maxflattie;
        private DevExpress.XtraEditors.LabelControl labelControl1;
        private DevExpress.XtraEditors.LabelControl labelControl2;
        private DevExpress.XtraEditors.GroupControl gc_default_euro;
        private DevExpress.XtraEditors.ComboBoxEdit cb_eurosize_height;
        private DevExpress.XtraEditors.LabelControl lb_2;
        private DevExpress.XtraEditors.ComboBoxEdit cb_eurosize_width;
        private DevExpress.XtraEditors.LabelControl lb_1;
        private DevExpress.XtraEditors.GroupControl gc_default_outcorner;
        private DevExpress.XtraEditors.RadioGroup rg_outcorner_size;
        private DevExpress.XtraEditors.GroupControl gc_default_incorner;
        private DevExpress.XtraEditors.ComboBoxEdit cb_incorner_height;
        private DevExpress.XtraEditors.LabelControl lb_5;
        private DevExpress.XtraEditors.ComboBoxEdit cb_incorner_depth;
        private DevExpress.XtraEditors.LabelControl lb_4;
        private DevExpress.XtraEditors.ComboBoxEdit cb_incorner_width;
        private DevExpress.XtraEditors.LabelControl lb_3;
        private DevExpress.XtraEditors.GroupControl groupControl2;
        private DevExpress.XtraEditors.CheckedListBoxControl checkedListBoxControl1;
        private DevExpress.XtraEditors.CheckedListBoxControl checkedListBoxControl2;
        private DevExpress.XtraEditors.GroupControl groupControl3;


        /// <summary>
        /// Holds the one open dialog; the FormClosed handler added in GetInstance clears it, so the
        /// next call builds a fresh form.
        /// </summary>
        public static SettingForm form;

        /// <summary>
        /// Returns the open dialog if there is one, otherwise builds it with the given type. The
        /// type only matters on that first creation, so a later call with another type gets the
        /// existing form unchanged. Activate brings the form to the front either way.
        /// </summary>
        public static SettingForm GetInstance(int type)
        {
            if (form == null)
            {
                form = new SettingForm(type);
                form.FormClosed += delegate (object sender, FormClosedEventArgs args)
                {
                    form = null;
                };

            }

            form.Activate();
            return form;
        }
        /// <summary>
        /// Filled on save, for example "300!br!3!br!2". It stays "300" if the dialog closes without
        /// saving.
        /// </summary>
        public string result = "300";


        public SettingForm(int type)
        {
            InitializeComponent();
            InitControl();

            // Runs after InitControl, so these fixed indices replace the saved ones. Per the
            // designer item lists they are width 600, height 1200, outcorner 2400mm, incorner
            // height 1200, depth 100 and width 100. Setting the euro indices also fires their
            // SelectedIndexChanged handlers.
            if (type == TRIAL)
            {
                cb_eurosize_height.Enabled = false;
                cb_eurosize_width.Enabled = false;
                rg_outcorner_size.Enabled = false;
                cb_incorner_depth.Enabled = false;
                cb_incorner_height.Enabled = false;
                cb_incorner_width.Enabled = false;
                cb_eurosize_width.SelectedIndex = 8;
                cb_eurosize_height.SelectedIndex = 2;
                rg_outcorner_size.SelectedIndex = 2;
                cb_incorner_height.SelectedIndex = 2;
                cb_incorner_depth.SelectedIndex = 0;
                cb_incorner_width.SelectedIndex = 0;
            }       
        }

        private void InitControl()
        {
            // KeyPreview lets SettingForm_KeyDown see Escape and Return even when a child editor
            // has focus.
            this.KeyPreview = true;
            te_maxflattie.Text = Settings.Default.FlattieLength;
            // Assigning these indices fires the euro SelectedIndexChanged handlers, which check
            // and disable the matching list items before the saved flags below are applied.
            cb_eurosize_width.SelectedIndex = Settings.Default.EuroWidth;
            cb_eurosize_height.SelectedIndex = Settings.Default.EuroHeight;
            rg_outcorner_size.SelectedIndex = Settings.Default.OutcornerHeight;
            cb_incorner_height.SelectedIndex = Settings.Default.IncornerHeight;
            cb_incorner_depth.SelectedIndex = Settings.Default.IncornerDepth;
            cb_incorner_width.SelectedIndex = Settings.Default.IncornerWidth;
            // Each saved string holds one "1" or "0" per list item, in list order, separated by
            // "!brbr!". The pattern has no regex metacharacters, so it splits literally. An empty
            // setting yields a single empty entry, which unchecks only the first item.
            string[] arr1 = Regex.Split(Settings.Default.UsingWidth, "!brbr!");
            string[] arr2 = Regex.Split(Settings.Default.UsingHeight, "!brbr!");
            // The flags are applied after the combo handlers ran, so the saved string decides the
            // final check mark, while the item disabled by a handler stays disabled.
            for (int i = 0; i < arr1.Count(); i++)
            {
                if (arr1[i] == "1")
                {
                    checkedListBoxControl1.Items[i].CheckState = CheckState.Checked;
                }
                else
                {
                    checkedListBoxControl1.Items[i].CheckState = CheckState.Unchecked;
                }
            }
            for (int i = 0; i < arr2.Count(); i++)
            {
                if (arr2[i] == "1")
                {
                    checkedListBoxControl2.Items[i].CheckState = CheckState.Checked;
                }
                else
                {
                    checkedListBoxControl2.Items[i].CheckState = CheckState.Unchecked;
                }
            }

            // Runs last so the localized captions replace the designer text, including the
            // placeholder form title.
            InitStringResources();
        }

        private void InitStringResources()
        {
            this.Text = Resources.StringResources.Settings;
            groupControl1.Text = Resources.StringResources.Maximum_Flat_Tie_Length;
            labelControl1.Text= Resources.StringResources.Max_Length;
            Ok_btn.Text= Resources.StringResources.OK;
            Cancel_btn.Text=Resources.StringResources.Cancel;
            gc_default_euro.Text=Resources.StringResources.Euro_Form;
            gc_default_incorner.Text = Resources.StringResources.Inconner;
            gc_default_outcorner.Text=Resources.StringResources.Outconner;
            lb_1.Text=Resources.StringResources.Width;
            lb_2.Text=Resources.StringResources.Height;
            lb_3.Text= Resources.StringResources.opt_Width;
            lb_4.Text= Resources.StringResources.opt_Depth;
            lb_5.Text= Resources.StringResources.opt_Height;
        }

        private void Ok_btn_Click(object sender, EventArgs e)
        {
            // The width and height parts are combo indices, not millimetre values.
            result = te_maxflattie.Text + "!br!" + cb_eurosize_width.SelectedIndex + "!br!"
           + cb_eurosize_height.SelectedIndex;

            Settings.Default.FlattieLength = te_maxflattie.Text;
            Settings.Default.EuroWidth = cb_eurosize_width.SelectedIndex;
            Settings.Default.EuroHeight = cb_eurosize_height.SelectedIndex;
            Settings.Default.OutcornerHeight = rg_outcorner_size.SelectedIndex;
            Settings.Default.IncornerHeight = cb_incorner_height.SelectedIndex;
            Settings.Default.IncornerWidth = cb_incorner_width.SelectedIndex;
            Settings.Default.IncornerDepth = cb_incorner_depth.SelectedIndex;

            // Builds one digit per item with "!brbr!" only between digits, which is the reverse of
            // the split in InitControl. Nine width items give nine digits and eight separators.
            string types1 = "";
            for (int i = 0; i < checkedListBoxControl1.ItemCount; i++)
            {
                if (checkedListBoxControl1.Items[i].CheckState == CheckState.Checked)
                {
                    types1 += "1";
                }
                else
                {
                    types1 += "0";
                }
                if (i != checkedListBoxControl1.ItemCount - 1)
                {
                    types1 += "!brbr!";
                }
            }
            string types2 = "";
            for (int i = 0; i < checkedListBoxControl2.ItemCount; i++)
            {
                if (checkedListBoxControl2.Items[i].CheckState == CheckState.Checked)
                {
                    types2 += "1";
                }
                else
                {
                    types2 += "0";
                }
                if (i != checkedListBoxControl2.ItemCount - 1)
                {
                    types2 += "!brbr!";
                }
            }

            Settings.Default.UsingWidth = types1;
            Settings.Default.UsingHeight = types2;
            // Persists the user settings, so the next InitControl reads these values.
            Settings.Default.Save();

            // When the form is shown with ShowDialog, setting DialogResult closes it and returns
            // OK to the caller.
            this.DialogResult = DialogResult.OK;
        }

        private void Cancel_btn_Click(object sender, EventArgs e)
        {
            // Leaves Settings.Default and result untouched.
            this.DialogResult = DialogResult.Cancel;
        }

        private void SettingForm_KeyDown(object sender, KeyEventArgs e)
        {
            // Escape closes without saving. Return repeats the whole OK save, so any change to
            // what gets stored has to be made in both handlers.
            if (e.KeyCode == Keys.Escape)
            {
                this.Close();
            }
            else if (e.KeyCode == Keys.Return)
            {
                // Same result as OK: length, width index and height index joined by "!br!".
                result = te_maxflattie.Text + "!br!" + cb_eurosize_width.SelectedIndex + "!br!"
               + cb_eurosize_height.SelectedIndex;

                Settings.Default.FlattieLength = te_maxflattie.Text;
                Settings.Default.EuroWidth = cb_eurosize_width.SelectedIndex;
                Settings.Default.EuroHeight = cb_eurosize_height.SelectedIndex;
                Settings.Default.OutcornerHeight = rg_outcorner_size.SelectedIndex;
                Settings.Default.IncornerHeight = cb_incorner_height.SelectedIndex;
                Settings.Default.IncornerWidth = cb_incorner_width.SelectedIndex;
                Settings.Default.IncornerDepth = cb_incorner_depth.SelectedIndex;
                string types1 = "";
                for (int i = 0; i < checkedListBoxControl1.ItemCount; i++)
                {
                    if (checkedListBoxControl1.Items[i].CheckState == CheckState.Checked)
                    {
                        types1 += "1";
                    }
                    else
                    {
                        types1 += "0";
                    }
                    if (i != checkedListBoxControl1.ItemCount - 1)
                    {
                        types1 += "!brbr!";
                    }
                }
                string types2 = "";
                for (int i = 0; i < checkedListBoxControl2.ItemCount; i++)
                {
                    if (checkedListBoxControl2.Items[i].CheckState == CheckState.Checked)
                    {
                        types2 += "1";
                    }
                    else
                    {
                        types2 += "0";
                    }
                    if (i != checkedListBoxControl2.ItemCount - 1)
                    {
                        types2 += "!brbr!";
                    }
                }

                Settings.Default.UsingWidth = types1;
                Settings.Default.UsingHeight = types2;

                Settings.Default.Save();
                this.DialogResult = DialogResult.OK;
            }
        }

        /// <summary>
        /// The combo items run 150 to 600 ascending while the list runs 600 to 150, so combo index
        /// i maps to list item 8 - i. For example, index 3 ("300") lands on item 5 ("300"). All
        /// items are re-enabled first so only the new default is locked; the previous default stays
        /// checked but becomes editable again.
        /// </summary>
        private void cb_eurosize_width_SelectedIndexChanged(object sender, EventArgs e)
        {
            for (int i = 0; i < checkedListBoxControl1.ItemCount; i++)
            {
                checkedListBoxControl1.Items[i].Enabled = true;
            }
            checkedListBoxControl1.Items[8-cb_eurosize_width.SelectedIndex].CheckState = CheckState.Checked;
            checkedListBoxControl1.Items[8-cb_eurosize_width.SelectedIndex].Enabled= false;
        }

        /// <summary>
        /// Heights run 600, 900, 1200 in the combo and 1200, 900, 600 in the list, so index i maps
        /// to item 2 - i. Index 0 ("600") marks item 2.
        /// </summary>
        private void cb_eurosize_height_SelectedIndexChanged(object sender, EventArgs e)
        {
            for (int i = 0; i < checkedListBoxControl2.ItemCount; i++)
            {
                checkedListBoxControl2.Items[i].Enabled = true;
            }
            checkedListBoxControl2.Items[2 - cb_eurosize_height.SelectedIndex].CheckState = CheckState.Checked;
            checkedListBoxControl2.Items[2 - cb_eurosize_height.SelectedIndex].Enabled = false;
        }

        /// <summary>
        /// Disposes the designer's component container before the base form releases its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer layout. The order of the combo, radio and checked-list items here is what the
        /// saved indices, the flag strings and the 8 - i and 2 - i mappings depend on.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingForm));
            this.groupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.labelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.te_maxflattie = new DevExpress.XtraEditors.TextEdit();
            this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.Cancel_btn = new DevExpress.XtraEditors.SimpleButton();
            this.Ok_btn = new DevExpress.XtraEditors.SimpleButton();
            this.gc_default_euro = new DevExpress.XtraEditors.GroupControl();
            this.cb_eurosize_height = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lb_2 = new DevExpress.XtraEditors.LabelControl();
            this.cb_eurosize_width = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lb_1 = new DevExpress.XtraEditors.LabelControl();
            this.gc_default_outcorner = new DevExpress.XtraEditors.GroupControl();
            this.rg_outcorner_size = new DevExpress.XtraEditors.RadioGroup();
            this.gc_default_incorner = new DevExpress.XtraEditors.GroupControl();
            this.cb_incorner_depth = new DevExpress.XtraEditors.ComboBoxEdit();
            this.cb_incorner_height = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lb_4 = new DevExpress.XtraEditors.LabelControl();
            this.lb_5 = new DevExpress.XtraEditors.LabelControl();
            this.cb_incorner_width = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lb_3 = new DevExpress.XtraEditors.LabelControl();
            this.groupControl2 = new DevExpress.XtraEditors.GroupControl();
            this.checkedListBoxControl1 = new DevExpress.XtraEditors.CheckedListBoxControl();
            this.checkedListBoxControl2 = new DevExpress.XtraEditors.CheckedListBoxControl();
            this.groupControl3 = new DevExpress.XtraEditors.GroupControl();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).BeginInit();
            this.groupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.te_maxflattie.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gc_default_euro)).BeginInit();
            this.gc_default_euro.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cb_eurosize_height.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cb_eurosize_width.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gc_default_outcorner)).BeginInit();
            this.gc_default_outcorner.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rg_outcorner_size.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gc_default_incorner)).BeginInit();
            this.gc_default_incorner.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cb_incorner_depth.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cb_incorner_height.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cb_incorner_width.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).BeginInit();
            this.groupControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.checkedListBoxControl1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkedListBoxControl2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).BeginInit();
            this.groupControl3.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupControl1
            // 
            this.groupControl1.Controls.Add(this.labelControl2);
            this.groupControl1.Controls.Add(this.te_maxflattie);
            this.groupControl1.Controls.Add(this.labelControl1);
            this.groupControl1.Location = new System.Drawing.Point(13, 242);
            this.groupControl1.Name = "groupControl1";
            this.groupControl1.Size = new System.Drawing.Size(291, 60);
            this.groupControl1.TabIndex = 0;
            this.groupControl1.Text = "Maximum Flat Tie Length";
            // 
            // labelControl2
            // 
            this.labelControl2.Location = new System.Drawing.Point(205, 34);
            this.labelControl2.Name = "labelControl2";
            this.labelControl2.Size = new System.Drawing.Size(20, 14);
            this.labelControl2.TabIndex = 2;
            this.labelControl2.Text = "mm";
            // 
            // te_maxflattie
            // 
            this.te_maxflattie.Location = new System.Drawing.Point(100, 31);
            this.te_maxflattie.Name = "te_maxflattie";
            this.te_maxflattie.Size = new System.Drawing.Size(100, 20);
            this.te_maxflattie.TabIndex = 1;
            // 
            // labelControl1
            // 
            this.labelControl1.Location = new System.Drawing.Point(22, 34);
            this.labelControl1.Name = "labelControl1";
            this.labelControl1.Size = new System.Drawing.Size(72, 14);
            this.labelControl1.TabIndex = 0;
            this.labelControl1.Text = "Max Length :";
            // 
            // Cancel_btn
            // 
            this.Cancel_btn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Cancel_btn.Location = new System.Drawing.Point(510, 307);
            this.Cancel_btn.Name = "Cancel_btn";
            this.Cancel_btn.Size = new System.Drawing.Size(85, 31);
            this.Cancel_btn.TabIndex = 1;
            this.Cancel_btn.Text = "Cancel";
            this.Cancel_btn.Click += new System.EventHandler(this.Cancel_btn_Click);
            // 
            // Ok_btn
            // 
            this.Ok_btn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Ok_btn.Location = new System.Drawing.Point(419, 307);
            this.Ok_btn.Name = "Ok_btn";
            this.Ok_btn.Size = new System.Drawing.Size(85, 31);
            this.Ok_btn.TabIndex = 2;
            this.Ok_btn.Text = "OK";
            this.Ok_btn.Click += new System.EventHandler(this.Ok_btn_Click);
            // 
            // gc_default_euro
            // 
            this.gc_default_euro.Controls.Add(this.cb_eurosize_height);
            this.gc_default_euro.Controls.Add(this.lb_2);
            this.gc_default_euro.Controls.Add(this.cb_eurosize_width);
            this.gc_default_euro.Controls.Add(this.lb_1);
            this.gc_default_euro.Location = new System.Drawing.Point(11, 12);
            this.gc_default_euro.Name = "gc_default_euro";
            this.gc_default_euro.Size = new System.Drawing.Size(291, 60);
            this.gc_default_euro.TabIndex = 3;
            this.gc_default_euro.Text = "Default euro form size";
            // 
            // cb_eurosize_height
            // 
            this.cb_eurosize_height.Location = new System.Drawing.Point(190, 30);
            this.cb_eurosize_height.Name = "cb_eurosize_height";
            this.cb_eurosize_height.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cb_eurosize_height.Properties.Items.AddRange(new object[] {
            "600",
            "900",
            "1200"});
            this.cb_eurosize_height.Size = new System.Drawing.Size(78, 20);
            this.cb_eurosize_height.TabIndex = 3;
            this.cb_eurosize_height.SelectedIndexChanged += new System.EventHandler(this.cb_eurosize_height_SelectedIndexChanged);
            // 
            // lb_2
            // 
            this.lb_2.Location = new System.Drawing.Point(148, 33);
            this.lb_2.Name = "lb_2";
            this.lb_2.Size = new System.Drawing.Size(36, 14);
            this.lb_2.TabIndex = 2;
            this.lb_2.Text = "Height";
            // 
            // cb_eurosize_width
            // 
            this.cb_eurosize_width.Location = new System.Drawing.Point(55, 30);
            this.cb_eurosize_width.Name = "cb_eurosize_width";
            this.cb_eurosize_width.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cb_eurosize_width.Properties.Items.AddRange(new object[] {
            "150",
            "200",
            "250",
            "300",
            "350",
            "400",
            "450",
            "500",
            "600"});
            this.cb_eurosize_width.Size = new System.Drawing.Size(78, 20);
            this.cb_eurosize_width.TabIndex = 1;
            this.cb_eurosize_width.SelectedIndexChanged += new System.EventHandler(this.cb_eurosize_width_SelectedIndexChanged);
            // 
            // lb_1
            // 
            this.lb_1.Location = new System.Drawing.Point(16, 33);
            this.lb_1.Name = "lb_1";
            this.lb_1.Size = new System.Drawing.Size(33, 14);
            this.lb_1.TabIndex = 0;
            this.lb_1.Text = "Width";
            // 
            // gc_default_outcorner
            // 
            this.gc_default_outcorner.Controls.Add(this.rg_outcorner_size);
            this.gc_default_outcorner.Location = new System.Drawing.Point(12, 176);
            this.gc_default_outcorner.Name = "gc_default_outcorner";
            this.gc_default_outcorner.Size = new System.Drawing.Size(291, 60);
            this.gc_default_outcorner.TabIndex = 4;
            this.gc_default_outcorner.Text = "Default outcorner size";
            // 
            // rg_outcorner_size
            // 
            this.rg_outcorner_size.Location = new System.Drawing.Point(5, 24);
            this.rg_outcorner_size.Name = "rg_outcorner_size";
            this.rg_outcorner_size.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "600mm"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "1200mm"),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(null, "2400mm")});
            this.rg_outcorner_size.Size = new System.Drawing.Size(281, 31);
            this.rg_outcorner_size.TabIndex = 4;
            // 
            // gc_default_incorner
            // 
            this.gc_default_incorner.Controls.Add(this.cb_incorner_depth);
            this.gc_default_incorner.Controls.Add(this.cb_incorner_height);
            this.gc_default_incorner.Controls.Add(this.lb_4);
            this.gc_default_incorner.Controls.Add(this.lb_5);
            this.gc_default_incorner.Controls.Add(this.cb_incorner_width);
            this.gc_default_incorner.Controls.Add(this.lb_3);
            this.gc_default_incorner.Location = new System.Drawing.Point(12, 78);
            this.gc_default_incorner.Name = "gc_default_incorner";
            this.gc_default_incorner.Size = new System.Drawing.Size(291, 92);
            this.gc_default_incorner.TabIndex = 5;
            this.gc_default_incorner.Text = "Default incorner size";
            // 
            // cb_incorner_depth
            // 
            this.cb_incorner_depth.Location = new System.Drawing.Point(189, 33);
            this.cb_incorner_depth.Name = "cb_incorner_depth";
            this.cb_incorner_depth.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cb_incorner_depth.Properties.Items.AddRange(new object[] {
            "100",
            "150",
            "200"});
            this.cb_incorner_depth.Size = new System.Drawing.Size(78, 20);
            this.cb_incorner_depth.TabIndex = 7;
            // 
            // cb_incorner_height
            // 
            this.cb_incorner_height.Location = new System.Drawing.Point(54, 63);
            this.cb_incorner_height.Name = "cb_incorner_height";
            this.cb_incorner_height.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cb_incorner_height.Properties.Items.AddRange(new object[] {
            "600",
            "900",
            "1200"});
            this.cb_incorner_height.Size = new System.Drawing.Size(78, 20);
            this.cb_incorner_height.TabIndex = 5;
            // 
            // lb_4
            // 
            this.lb_4.Location = new System.Drawing.Point(147, 36);
            this.lb_4.Name = "lb_4";
            this.lb_4.Size = new System.Drawing.Size(34, 14);
            this.lb_4.TabIndex = 6;
            this.lb_4.Text = "Depth";
            // 
            // lb_5
            // 
            this.lb_5.Location = new System.Drawing.Point(15, 66);
            this.lb_5.Name = "lb_5";
            this.lb_5.Size = new System.Drawing.Size(36, 14);
            this.lb_5.TabIndex = 4;
            this.lb_5.Text = "Height";
            // 
            // cb_incorner_width
            // 
            this.cb_incorner_width.Location = new System.Drawing.Point(54, 33);
            this.cb_incorner_width.Name = "cb_incorner_width";
            this.cb_incorner_width.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cb_incorner_width.Properties.Items.AddRange(new object[] {
            "100",
            "150",
            "200"});
            this.cb_incorner_width.Size = new System.Drawing.Size(78, 20);
            this.cb_incorner_width.TabIndex = 5;
            // 
            // lb_3
            // 
            this.lb_3.Location = new System.Drawing.Point(15, 36);
            this.lb_3.Name = "lb_3";
            this.lb_3.Size = new System.Drawing.Size(33, 14);
            this.lb_3.TabIndex = 4;
            this.lb_3.Text = "Width";
            // 
            // groupControl2
            // 
            this.groupControl2.Controls.Add(this.checkedListBoxControl1);
            this.groupControl2.Location = new System.Drawing.Point(309, 12);
            this.groupControl2.Name = "groupControl2";
            this.groupControl2.Size = new System.Drawing.Size(291, 77);
            this.groupControl2.TabIndex = 6;
            this.groupControl2.Text = "Using formwork width size";
            // 
            // checkedListBoxControl1
            // 
            this.checkedListBoxControl1.CheckOnClick = true;
            this.checkedListBoxControl1.ColumnWidth = 90;
            this.checkedListBoxControl1.Items.AddRange(new DevExpress.XtraEditors.Controls.CheckedListBoxItem[] {
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "600"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "500"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "450"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "400"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "350"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "300"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "250"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "200"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "150")});
            this.checkedListBoxControl1.Location = new System.Drawing.Point(2, 21);
            this.checkedListBoxControl1.MultiColumn = true;
            this.checkedListBoxControl1.Name = "checkedListBoxControl1";
            this.checkedListBoxControl1.Size = new System.Drawing.Size(287, 54);
            this.checkedListBoxControl1.TabIndex = 0;
            // 
            // checkedListBoxControl2
            // 
            this.checkedListBoxControl2.CheckOnClick = true;
            this.checkedListBoxControl2.ColumnWidth = 90;
            this.checkedListBoxControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkedListBoxControl2.Items.AddRange(new DevExpress.XtraEditors.Controls.CheckedListBoxItem[] {
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "1200"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "900"),
            new DevExpress.XtraEditors.Controls.CheckedListBoxItem(null, "600")});
            this.checkedListBoxControl2.Location = new System.Drawing.Point(2, 21);
            this.checkedListBoxControl2.MultiColumn = true;
            this.checkedListBoxControl2.Name = "checkedListBoxControl2";
            this.checkedListBoxControl2.Size = new System.Drawing.Size(287, 54);
            this.checkedListBoxControl2.TabIndex = 0;
            // 
            // groupControl3
            // 
            this.groupControl3.Controls.Add(this.checkedListBoxControl2);
            this.groupControl3.Location = new System.Drawing.Point(309, 93);
            this.groupControl3.Name = "groupControl3";
            this.groupControl3.Size = new System.Drawing.Size(291, 77);
            this.groupControl3.TabIndex = 7;
            this.groupControl3.Text = "Using formwork height size";
            // 
            // SettingForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(607, 350);
            this.Controls.Add(this.groupControl3);
            this.Controls.Add(this.groupControl2);
            this.Controls.Add(this.gc_default_incorner);
            this.Controls.Add(this.gc_default_outcorner);
            this.Controls.Add(this.gc_default_euro);
            this.Controls.Add(this.Ok_btn);
            this.Controls.Add(this.Cancel_btn);
            this.Controls.Add(this.groupControl1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "SettingForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "e";
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.SettingForm_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).EndInit();
            this.groupControl1.ResumeLayout(false);
            this.groupControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.te_maxflattie.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gc_default_euro)).EndInit();
            this.gc_default_euro.ResumeLayout(false);
            this.gc_default_euro.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cb_eurosize_height.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cb_eurosize_width.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gc_default_outcorner)).EndInit();
            this.gc_default_outcorner.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.rg_outcorner_size.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gc_default_incorner)).EndInit();
            this.gc_default_incorner.ResumeLayout(false);
            this.gc_default_incorner.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cb_incorner_depth.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cb_incorner_height.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cb_incorner_width.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).EndInit();
            this.groupControl2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.checkedListBoxControl1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkedListBoxControl2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).EndInit();
            this.groupControl3.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
