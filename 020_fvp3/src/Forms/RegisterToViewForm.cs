using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Svg;
using DevExpress.XtraBars.Ribbon;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraLayout;
using fvp3.Controls;
using fvp3.Data;
using fvp3.Helper;
using fvp3.Properties;
using fvp3.Resources;
using fvp3.Util;
using System;
using System.Drawing.Drawing2D;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace fvp3.Forms
{
    public class RegisterToViewForm : RibbonForm, IFileTypeOpener, IFileInfoLoaderCallbacks
    {
        /// <summary>
        /// Set only by OpenFile and null until then, so the file name, path and inspect actions
        /// rely on OpenFile having run.
        /// </summary>
        string currentFilePath;
        FileType currentFileType;
        FileInfoControl fileInfoControl;
        LayoutControl layoutControl;

        /// <summary>
        /// The constructor swaps the designer placeholder texts for localized strings and applies
        /// dark-skin colours. It builds the info layout last, so fileInfoControl exists before any
        /// OpenFile call.
        /// </summary>
        public RegisterToViewForm()
        {
            this.InitializeComponent();
            this.ribbonPage1.Text = strings.RibbonPageHome;

            this.toInspectLabel.Text = strings.RegToViewInspectMessage;
            this.inspectButton.Text = strings.InspectView;
            this.titleLabel.Text = strings.RegToViewFormTitleMessage;
            this.registerLabel.Text = strings.RegToViewFormRegister;
            this.registerButtonMessage.Text = strings.RegToViewClickBelow;
            this.registerButton.Text = strings.RegFormRegisterButton;
            this.whyCantOpenLinkLabel.Text = strings.RegToViewWhyCantOpen;
            this.iconPictureEdit.Image = Globals.FVP3_ICON_256_IMAGE;

            SkinHelper.SetGreenButtonColors(registerButton);

            string skin = SkinHelper.CurrentSkinName();
            // The skin name is matched exactly; every other skin keeps the designer colours.
            if (skin == "FVP3 Dark")
            {
                this.xtraScrollableControl1.BackColor = Globals.DarkSkinBackgroundDark;

                this.panelControl2.Appearance.BackColor = System.Drawing.Color.FromArgb(69, 90, 100);
                this.panelControl2.Appearance.BorderColor = System.Drawing.Color.FromArgb(106, 106, 106);
                this.titleLabel.Appearance.ForeColor = System.Drawing.Color.White;
                this.iconPictureEdit.Properties.Appearance.BackColor = Globals.DarkSkinBackgroundDark;
                // If the white delete icon cannot be read, the exception is swallowed and the
                // designer icon stays.
                try
                {
                    borderlessButton1.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
                    borderlessButton1.Appearance.ForeColor = System.Drawing.Color.White;
                    Stream s = Assembly.GetExecutingAssembly().GetManifestResourceStream("fvp3.Resources.icons8-delete-white.svg");
                    borderlessButton1.ImageOptions.SvgImage = SvgImage.FromStream(s);
                }
                catch (Exception) { }                
            }

            // Both returned parts are kept: the layout is used by ToggleFileInfoView, and the info
            // control by OnFileInfoLoaded and GetFileInfo.
            Tuple<LayoutControl,FileInfoControl> pair = FileInfoHelper.CreateLayoutControl(this, xtraScrollableControl1, true);
            this.layoutControl = pair.Item1;
            this.fileInfoControl = pair.Item2;
        }

        void updateFileInfo()
        {
            new FileInfoLoader(this).Execute(currentFilePath, currentFileType, true, true, false);
        }

        public void OnFileInfoLoaded(Data.FileInfo fileInfo)
        {
            // The loader can report back after the form is closed, and returning here keeps
            // disposed controls from being touched.
            if (this.IsDisposed)
                return;
            if (this.fileInfoControl != null)
                this.fileInfoControl.RefreshFileInfo(fileInfo);
        }

        public void ToggleFileInfoView()
        {
            FileInfoHelper.ToggleFileInfoView(layoutControl);
        }

        #region IFileTypeOpener

        /// <summary>
        /// Nothing on this form is editable, so closing always succeeds and IsModified always
        /// reports false.
        /// </summary>
        public bool CloseFile()
        {
            return true;
        }

        public string GetCurrentFileName()
        {
            return FileUtils.GetFileName(currentFilePath);
        }

        public string GetCurrentFilePath()
        {
            return currentFilePath;
        }

        public Data.FileInfo GetFileInfo()
        {
            // Returns whatever info the control last received, so it may not reflect the current
            // file if the load has not yet finished.
            return this.fileInfoControl.GetCurrentFileInfo();
        }

        public bool IsModified()
        {
            return false;
        }

        /// <summary>
        /// Always reports success, because the page is shown whether or not the file info loads.
        /// </summary>
        public FileOpenResult OpenFile(string filePath, FileType fileType)
        {
            this.currentFilePath = filePath;
            this.currentFileType = fileType;
            this.Text = GetCurrentFileName();
            updateFileInfo();
            return FileOpenResult.True;
        }

        public void TearDown()
        {
        }

        #endregion

        void RegisterToViewForm_Load(object sender, EventArgs e)
        {
            // Toggling assumes the info panel starts visible, so this hides it when the setting is
            // off.
            if (!Globals.LocalSettings.ShowFileInfoPanel)
                this.ToggleFileInfoView();

            // An empty label is placed at the right end of the wider of the register message and
            // the title, 100 DPI-scaled pixels down. With the designer sizes, max(0+0+512, 70+559)
            // = 629.
            LabelControl label = new LabelControl();
            label.Text = "";
            label.Left = Math.Max(this.xtraScrollableControl1.Left + this.registerButtonMessage.Left + this.registerButtonMessage.Width, this.titleLabel.Left + this.titleLabel.Width);
            label.Top = DpiUtils.GetScaledDpiValue(100);
            this.xtraScrollableControl1.Controls.Add(label);

            // Need to increase the size of the 'Inspect' button - it doesn't grow automatically.
            System.Drawing.Size size = this.inspectButton.CalcBestSize();
            // The button only grows to fit longer localized text; it never shrinks below its
            // designer width of 128.
            if (size.Width > this.inspectButton.Width)
                this.inspectButton.Width = size.Width;
        }

        void registerButton_Click(object sender, EventArgs e)
        {
            ((MainForm)this.MdiParent).DoUpgradeFlow(true);
        }

        void inspectButton_Click(object sender, EventArgs e)
        {
            ((MainForm)this.MdiParent).ShowInspector(this.currentFilePath);
        }

        void whyCantViewLinkLabel_Click(object sender, EventArgs e)
        {
            DevExpress.XtraEditors.XtraMessageBox.Show(strings.RegisterViewOpenMessage, strings.RegisterViewWhyCantOpen, MessageBoxButtons.OK, MessageBoxIcon.None);
        }

        void borderlessButton1_Click(object sender, EventArgs e)
        {
            // Closing the banner shifts the content up by the banner's height, e.g. containerPanel
            // moves from 93 to 25 with the designer's 68-pixel banner.
            int height = this.panelControl2.Height;
            this.panelControl2.Visible = false;
            this.containerPanel.Top -= height;
        }

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Only the designer's components container is disposed here; the base class disposes child
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RegisterToViewForm));
            this.ribbon = new DevExpress.XtraBars.Ribbon.RibbonControl();
            this.ribbonPage1 = new DevExpress.XtraBars.Ribbon.RibbonPage();
            this.ribbonStatusBar = new DevExpress.XtraBars.Ribbon.RibbonStatusBar();
            this.containerPanel = new DevExpress.XtraEditors.PanelControl();
            this.registerButtonMessage = new DevExpress.XtraEditors.LabelControl();
            this.registerButton = new DevExpress.XtraEditors.SimpleButton();
            this.iconPictureEdit = new DevExpress.XtraEditors.PictureEdit();
            this.registerLabel = new DevExpress.XtraEditors.LabelControl();
            this.inspectButton = new DevExpress.XtraEditors.SimpleButton();
            this.toInspectLabel = new DevExpress.XtraEditors.LabelControl();
            this.hrLabelControl = new DevExpress.XtraEditors.LabelControl();
            this.whyCantOpenLinkLabel = new DevExpress.XtraEditors.HyperlinkLabelControl();
            this.panelControl2 = new DevExpress.XtraEditors.PanelControl();
            this.pictureEdit1 = new DevExpress.XtraEditors.PictureEdit();
            this.titleLabel = new DevExpress.XtraEditors.LabelControl();
            this.xtraScrollableControl1 = new DevExpress.XtraEditors.XtraScrollableControl();
            this.borderlessButton1 = new fvp3.Controls.BorderlessButton();
            ((System.ComponentModel.ISupportInitialize)(this.ribbon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.containerPanel)).BeginInit();
            this.containerPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconPictureEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl2)).BeginInit();
            this.panelControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureEdit1.Properties)).BeginInit();
            this.xtraScrollableControl1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ribbon
            // 
            this.ribbon.ExpandCollapseItem.Id = 0;
            this.ribbon.Items.AddRange(new DevExpress.XtraBars.BarItem[] {
            this.ribbon.ExpandCollapseItem,
            this.ribbon.SearchEditItem});
            this.ribbon.Location = new System.Drawing.Point(0, 0);
            this.ribbon.MaxItemId = 1;
            this.ribbon.Name = "ribbon";
            this.ribbon.Pages.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPage[] {
            this.ribbonPage1});
            this.ribbon.Size = new System.Drawing.Size(1024, 151);
            this.ribbon.StatusBar = this.ribbonStatusBar;
            // 
            // ribbonPage1
            // 
            this.ribbonPage1.Name = "ribbonPage1";
            this.ribbonPage1.Text = "Home";
            // 
            // ribbonStatusBar
            // 
            this.ribbonStatusBar.Location = new System.Drawing.Point(0, 785);
            this.ribbonStatusBar.Name = "ribbonStatusBar";
            this.ribbonStatusBar.Ribbon = this.ribbon;
            this.ribbonStatusBar.Size = new System.Drawing.Size(1024, 21);
            this.ribbonStatusBar.Visible = false;
            // 
            // containerPanel
            // 
            this.containerPanel.AutoSize = true;
            this.containerPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.containerPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.containerPanel.Controls.Add(this.registerButtonMessage);
            this.containerPanel.Controls.Add(this.registerButton);
            this.containerPanel.Controls.Add(this.iconPictureEdit);
            this.containerPanel.Controls.Add(this.registerLabel);
            this.containerPanel.Controls.Add(this.inspectButton);
            this.containerPanel.Controls.Add(this.toInspectLabel);
            this.containerPanel.Controls.Add(this.hrLabelControl);
            this.containerPanel.Controls.Add(this.whyCantOpenLinkLabel);
            this.containerPanel.Location = new System.Drawing.Point(28, 93);
            this.containerPanel.Name = "containerPanel";
            this.containerPanel.Size = new System.Drawing.Size(518, 425);
            this.containerPanel.TabIndex = 12;
            // 
            // registerButtonMessage
            // 
            this.registerButtonMessage.Appearance.Font = new System.Drawing.Font("Segoe UI", 11F);
            this.registerButtonMessage.Appearance.Options.UseFont = true;
            this.registerButtonMessage.Location = new System.Drawing.Point(0, 123);
            this.registerButtonMessage.Name = "registerButtonMessage";
            this.registerButtonMessage.Size = new System.Drawing.Size(512, 20);
            this.registerButtonMessage.TabIndex = 26;
            this.registerButtonMessage.Text = "To open this file, please register File Viewer Plus by clicking the button below:";
            // 
            // registerButton
            // 
            this.registerButton.Appearance.BackColor = System.Drawing.Color.FromArgb(67, 160, 71);
            this.registerButton.Appearance.BorderColor = System.Drawing.Color.FromArgb(67, 160, 71);
            this.registerButton.Appearance.Font = new System.Drawing.Font("Tahoma", 15F, System.Drawing.FontStyle.Bold);
            this.registerButton.Appearance.ForeColor = System.Drawing.Color.White;
            this.registerButton.Appearance.Options.UseBackColor = true;
            this.registerButton.Appearance.Options.UseBorderColor = true;
            this.registerButton.Appearance.Options.UseFont = true;
            this.registerButton.Appearance.Options.UseForeColor = true;
            this.registerButton.AppearanceHovered.BackColor = System.Drawing.Color.FromArgb(76, 175, 80);
            this.registerButton.AppearanceHovered.Options.UseBackColor = true;
            this.registerButton.AppearancePressed.BackColor = System.Drawing.Color.FromArgb(67, 160, 71);
            this.registerButton.AppearancePressed.Options.UseBackColor = true;
            this.registerButton.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.registerButton.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
            this.registerButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.registerButton.ImageOptions.ImageToTextIndent = 8;
            this.registerButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_checked;
            this.registerButton.ImageOptions.SvgImageSize = new System.Drawing.Size(32, 32);
            this.registerButton.Location = new System.Drawing.Point(0, 169);
            this.registerButton.Name = "registerButton";
            this.registerButton.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False;
            this.registerButton.Size = new System.Drawing.Size(405, 58);
            this.registerButton.TabIndex = 25;
            this.registerButton.Text = "Register";
            this.registerButton.Click += new System.EventHandler(this.registerButton_Click);
            // 
            // iconPictureEdit
            // 
            this.iconPictureEdit.EditValue = global::fvp3.Properties.Resources.fvp3_icon_256;
            this.iconPictureEdit.Location = new System.Drawing.Point(0, 0);
            this.iconPictureEdit.Name = "iconPictureEdit";
            this.iconPictureEdit.Properties.AllowFocused = false;
            this.iconPictureEdit.Properties.AllowScrollOnMouseWheel = DevExpress.Utils.DefaultBoolean.False;
            this.iconPictureEdit.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.False;
            this.iconPictureEdit.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.iconPictureEdit.Properties.NullText = " ";
            this.iconPictureEdit.Properties.PictureInterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
            this.iconPictureEdit.Properties.ReadOnly = true;
            this.iconPictureEdit.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.iconPictureEdit.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.iconPictureEdit.Size = new System.Drawing.Size(96, 96);
            this.iconPictureEdit.TabIndex = 0;
            // 
            // registerLabel
            // 
            this.registerLabel.Appearance.Font = new System.Drawing.Font("Segoe UI", 21F);
            this.registerLabel.Appearance.Options.UseFont = true;
            this.registerLabel.Location = new System.Drawing.Point(102, 32);
            this.registerLabel.Name = "registerLabel";
            this.registerLabel.Size = new System.Drawing.Size(303, 38);
            this.registerLabel.TabIndex = 1;
            this.registerLabel.Text = "Register File Viewer Plus";
            // 
            // inspectButton
            // 
            this.inspectButton.Appearance.Font = new System.Drawing.Font("Segoe UI", 11F);
            this.inspectButton.Appearance.Options.UseFont = true;
            this.inspectButton.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
            this.inspectButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter;
            this.inspectButton.ImageOptions.ImageToTextIndent = 8;
            this.inspectButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_view;
            this.inspectButton.ImageOptions.SvgImageSize = new System.Drawing.Size(24, 24);
            this.inspectButton.Location = new System.Drawing.Point(0, 378);
            this.inspectButton.Name = "inspectButton";
            this.inspectButton.Padding = new System.Windows.Forms.Padding(10, 8, 10, 8);
            this.inspectButton.Size = new System.Drawing.Size(128, 44);
            this.inspectButton.TabIndex = 7;
            this.inspectButton.Text = "Inspect";
            this.inspectButton.Click += new System.EventHandler(this.inspectButton_Click);
            // 
            // toInspectLabel
            // 
            this.toInspectLabel.Appearance.Font = new System.Drawing.Font("Segoe UI", 11F);
            this.toInspectLabel.Appearance.Options.UseFont = true;
            this.toInspectLabel.Location = new System.Drawing.Point(0, 334);
            this.toInspectLabel.Name = "toInspectLabel";
            this.toInspectLabel.Size = new System.Drawing.Size(388, 20);
            this.toInspectLabel.TabIndex = 4;
            this.toInspectLabel.Text = "To inspect the file contents for free, click the button below:";
            // 
            // hrLabelControl
            // 
            this.hrLabelControl.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.hrLabelControl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.hrLabelControl.LineVisible = true;
            this.hrLabelControl.Location = new System.Drawing.Point(0, 302);
            this.hrLabelControl.Name = "hrLabelControl";
            this.hrLabelControl.Size = new System.Drawing.Size(518, 13);
            this.hrLabelControl.TabIndex = 3;
            // 
            // whyCantOpenLinkLabel
            // 
            this.whyCantOpenLinkLabel.Appearance.Font = new System.Drawing.Font("Segoe UI", 11F);
            this.whyCantOpenLinkLabel.Appearance.Options.UseFont = true;
            this.whyCantOpenLinkLabel.Location = new System.Drawing.Point(0, 254);
            this.whyCantOpenLinkLabel.Name = "whyCantOpenLinkLabel";
            this.whyCantOpenLinkLabel.Size = new System.Drawing.Size(169, 20);
            this.whyCantOpenLinkLabel.TabIndex = 2;
            this.whyCantOpenLinkLabel.Text = "Why can\'t I open this file?";
            this.whyCantOpenLinkLabel.Click += new System.EventHandler(this.whyCantViewLinkLabel_Click);
            // 
            // panelControl2
            // 
            this.panelControl2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panelControl2.Appearance.BackColor = System.Drawing.Color.FromArgb(255, 243, 224);
            this.panelControl2.Appearance.BorderColor = System.Drawing.Color.FromArgb(189, 189, 189);
            this.panelControl2.Appearance.Options.UseBackColor = true;
            this.panelControl2.Appearance.Options.UseBorderColor = true;
            this.panelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
            this.panelControl2.Controls.Add(this.borderlessButton1);
            this.panelControl2.Controls.Add(this.pictureEdit1);
            this.panelControl2.Controls.Add(this.titleLabel);
            this.panelControl2.Location = new System.Drawing.Point(-2, -2);
            this.panelControl2.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat;
            this.panelControl2.LookAndFeel.UseDefaultLookAndFeel = false;
            this.panelControl2.Name = "panelControl2";
            this.panelControl2.Size = new System.Drawing.Size(1028, 68);
            this.panelControl2.TabIndex = 10;
            // 
            // pictureEdit1
            // 
            this.pictureEdit1.EditValue = resources.GetObject("pictureEdit1.EditValue");
            this.pictureEdit1.Location = new System.Drawing.Point(12, 10);
            this.pictureEdit1.MenuManager = this.ribbon;
            this.pictureEdit1.Name = "pictureEdit1";
            this.pictureEdit1.Properties.AllowFocused = false;
            this.pictureEdit1.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.pictureEdit1.Properties.Appearance.Options.UseBackColor = true;
            this.pictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.pictureEdit1.Properties.ReadOnly = true;
            this.pictureEdit1.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.pictureEdit1.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch;
            this.pictureEdit1.Size = new System.Drawing.Size(48, 48);
            this.pictureEdit1.TabIndex = 1;
            // 
            // titleLabel
            // 
            this.titleLabel.Appearance.Font = new System.Drawing.Font("Segoe UI", 13F);
            this.titleLabel.Appearance.Options.UseFont = true;
            this.titleLabel.Location = new System.Drawing.Point(70, 23);
            this.titleLabel.Name = "titleLabel";
            this.titleLabel.Size = new System.Drawing.Size(559, 23);
            this.titleLabel.TabIndex = 0;
            this.titleLabel.Text = "Your trial has expired.  You must register File Viewer Plus to open this file.";
            // 
            // xtraScrollableControl1
            // 
            this.xtraScrollableControl1.Controls.Add(this.containerPanel);
            this.xtraScrollableControl1.Controls.Add(this.panelControl2);
            this.xtraScrollableControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.xtraScrollableControl1.Location = new System.Drawing.Point(0, 151);
            this.xtraScrollableControl1.Name = "xtraScrollableControl1";
            this.xtraScrollableControl1.Size = new System.Drawing.Size(1024, 634);
            this.xtraScrollableControl1.TabIndex = 5;
            // 
            // borderlessButton1
            // 
            this.borderlessButton1.AllowFocus = false;
            this.borderlessButton1.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.borderlessButton1.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.borderlessButton1.Appearance.Options.UseBackColor = true;
            this.borderlessButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.borderlessButton1.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_delete;
            this.borderlessButton1.ImageOptions.SvgImageSize = new System.Drawing.Size(18, 18);
            this.borderlessButton1.Location = new System.Drawing.Point(990, 23);
            this.borderlessButton1.LookAndFeel.Style = LookAndFeelStyle.UltraFlat;
            this.borderlessButton1.LookAndFeel.UseDefaultLookAndFeel = false;
            this.borderlessButton1.Name = "borderlessButton1";
            this.borderlessButton1.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False;
            this.borderlessButton1.Size = new System.Drawing.Size(24, 24);
            this.borderlessButton1.TabIndex = 3;
            this.borderlessButton1.TabStop = false;
            this.borderlessButton1.Click += new System.EventHandler(this.borderlessButton1_Click);
            // 
            // RegisterToViewForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1024, 806);
            this.Controls.Add(this.xtraScrollableControl1);
            this.Controls.Add(this.ribbonStatusBar);
            this.Controls.Add(this.ribbon);
            this.Name = "RegisterToViewForm";
            this.Ribbon = this.ribbon;
            this.StatusBar = this.ribbonStatusBar;
            this.Text = "RegisterToViewForm";
            this.Load += new System.EventHandler(this.RegisterToViewForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.ribbon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.containerPanel)).EndInit();
            this.containerPanel.ResumeLayout(false);
            this.containerPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconPictureEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl2)).EndInit();
            this.panelControl2.ResumeLayout(false);
            this.panelControl2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureEdit1.Properties)).EndInit();
            this.xtraScrollableControl1.ResumeLayout(false);
            this.xtraScrollableControl1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// Designer-created controls. panelControl2 is the dismissible banner, and containerPanel
        /// holds the register and inspect content inside xtraScrollableControl1.
        /// </summary>
        private DevExpress.XtraBars.Ribbon.RibbonControl ribbon;
        private DevExpress.XtraBars.Ribbon.RibbonPage ribbonPage1;
        private DevExpress.XtraBars.Ribbon.RibbonStatusBar ribbonStatusBar;
        
        private PanelControl panelControl2;
        private PictureEdit pictureEdit1;
        private LabelControl titleLabel;
        private PanelControl containerPanel;
        private PictureEdit iconPictureEdit;
        private LabelControl registerLabel;
        private SimpleButton inspectButton;
        private LabelControl toInspectLabel;
        private LabelControl hrLabelControl;
        private HyperlinkLabelControl whyCantOpenLinkLabel;
        private LabelControl registerButtonMessage;
        private SimpleButton registerButton;
        private XtraScrollableControl xtraScrollableControl1;
        private BorderlessButton borderlessButton1;

        #endregion

    }
}
