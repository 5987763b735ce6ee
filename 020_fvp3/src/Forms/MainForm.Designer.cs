namespace fvp3.Forms
{
    partial class MainForm
    {
        private System.ComponentModel.IContainer components;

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
            this.components = new System.ComponentModel.Container();
            this.applicationMenu1 = new DevExpress.XtraBars.Ribbon.ApplicationMenu(this.components);
            this.newWindowBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.openFileButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.closeBarButton = new DevExpress.XtraBars.BarButtonItem();
            this.exportFileInfoButton = new DevExpress.XtraBars.BarButtonItem();
            this.convertFilesBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.closeAllDocumentsItem = new DevExpress.XtraBars.BarButtonItem();
            this.preferencesBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.exitBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.ribbon = new DevExpress.XtraBars.Ribbon.RibbonControl();
            this.barAndDockingController1 = new DevExpress.XtraBars.BarAndDockingController(this.components);
            this.homeTabSaveAsButton = new DevExpress.XtraBars.BarButtonItem();
            this.homeTabSaveButton = new DevExpress.XtraBars.BarButtonItem();
            this.homeTabPrintButton = new DevExpress.XtraBars.BarButtonItem();
            this.homeTabFileInfoButton = new DevExpress.XtraBars.BarButtonItem();
            this.homeTabInspectButton = new DevExpress.XtraBars.BarButtonItem();
            this.barButtonGroup1 = new DevExpress.XtraBars.BarButtonGroup();
            this.barButtonItem14 = new DevExpress.XtraBars.BarButtonItem();
            this.helpMenu = new DevExpress.XtraBars.PopupMenu(this.components);
            this.helpUpgradeBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.helpUpgradeMajorVersion = new DevExpress.XtraBars.BarButtonItem();
            this.helpSupportedTypesBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.helpCheckForUpdatesBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.helpUserManualBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.helpAboutBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.upgradeBarButtonItem = new DevExpress.XtraBars.BarButtonItem();
            this.updateButton = new DevExpress.XtraBars.BarButtonItem();
            this.ribbonPage1 = new DevExpress.XtraBars.Ribbon.RibbonPage();
            this.ribbonPageGroup1 = new DevExpress.XtraBars.Ribbon.RibbonPageGroup();
            this.recentDocumentsPopupControlContainer1 = new DevExpress.XtraBars.PopupControlContainer(this.components);
            this.recentDocumentsXtraScrollableControl = new DevExpress.XtraEditors.XtraScrollableControl();
            this.defaultLookAndFeel1 = new DevExpress.LookAndFeel.DefaultLookAndFeel(this.components);
            this.documentManager1 = new DevExpress.XtraBars.Docking2010.DocumentManager(this.components);
            this.tabbedView1 = new DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView(this.components);
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.skinRegistration1 = new SkinRegistration();
            ((System.ComponentModel.ISupportInitialize)(this.applicationMenu1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ribbon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.barAndDockingController1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.helpMenu)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.recentDocumentsPopupControlContainer1)).BeginInit();
            this.recentDocumentsPopupControlContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.documentManager1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabbedView1)).BeginInit();
            this.SuspendLayout();
            // 
            // applicationMenu1
            // 
            this.applicationMenu1.ItemLinks.Add(this.newWindowBarButtonItem);
            this.applicationMenu1.ItemLinks.Add(this.openFileButtonItem);
            this.applicationMenu1.ItemLinks.Add(this.closeBarButton);
            this.applicationMenu1.ItemLinks.Add(this.exportFileInfoButton);
            this.applicationMenu1.ItemLinks.Add(this.convertFilesBarButtonItem);
            this.applicationMenu1.ItemLinks.Add(this.closeAllDocumentsItem);
            this.applicationMenu1.ItemLinks.Add(this.preferencesBarButtonItem);
            this.applicationMenu1.ItemLinks.Add(this.exitBarButtonItem);
            this.applicationMenu1.MenuDrawMode = DevExpress.XtraBars.MenuDrawMode.SmallImagesText;
            this.applicationMenu1.Name = "applicationMenu1";
            this.applicationMenu1.Ribbon = this.ribbon;
            this.applicationMenu1.RightPaneControlContainer = this.recentDocumentsPopupControlContainer1;
            this.applicationMenu1.ShowRightPane = true;
            this.applicationMenu1.BeforePopup += new System.ComponentModel.CancelEventHandler(this.applicationMenu1_BeforePopup);
            // 
            // newWindowBarButtonItem
            // 
            this.newWindowBarButtonItem.Caption = "New Window";
            this.newWindowBarButtonItem.Id = 14;
            this.newWindowBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_new_window;
            this.newWindowBarButtonItem.Name = "newWindowBarButtonItem";
            this.newWindowBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barButtonItem8_ItemClick);
            // 
            // openFileButtonItem
            // 
            this.openFileButtonItem.Caption = "Open a file...";
            this.openFileButtonItem.Id = 18;
            this.openFileButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_open;
            this.openFileButtonItem.ItemShortcut = new DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.O));
            this.openFileButtonItem.Name = "openFileButtonItem";
            this.openFileButtonItem.ShowItemShortcut = DevExpress.Utils.DefaultBoolean.True;
            this.openFileButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barButtonItem2_ItemClick);
            // 
            // closeBarButton
            // 
            this.closeBarButton.Caption = "Close";
            this.closeBarButton.Id = 23;
            this.closeBarButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_cancel;
            this.closeBarButton.ItemShortcut = new DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.W));
            this.closeBarButton.Name = "closeBarButton";
            this.closeBarButton.ShowItemShortcut = DevExpress.Utils.DefaultBoolean.True;
            this.closeBarButton.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.closeBarButton_ItemClick);
            // 
            // exportFileInfoButton
            // 
            this.exportFileInfoButton.Caption = "Export File Info...";
            this.exportFileInfoButton.Id = 27;
            this.exportFileInfoButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_info;
            this.exportFileInfoButton.ItemShortcut = new DevExpress.XtraBars.BarShortcut(((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Shift) | System.Windows.Forms.Keys.X));
            this.exportFileInfoButton.Name = "exportFileInfoButton";
            this.exportFileInfoButton.ShowItemShortcut = DevExpress.Utils.DefaultBoolean.True;
            this.exportFileInfoButton.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.exportFileInfoButton_ItemClick);
            // 
            // convertFilesBarButtonItem
            // 
            this.convertFilesBarButtonItem.Caption = "Convert files...";
            this.convertFilesBarButtonItem.Id = 29;
            this.convertFilesBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_refresh2;
            this.convertFilesBarButtonItem.Name = "convertFilesBarButtonItem";
            this.convertFilesBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.convertFilesBarButtonItem_ItemClick);
            // 
            // closeAllDocumentsItem
            // 
            this.closeAllDocumentsItem.Caption = "Close all documents";
            this.closeAllDocumentsItem.Id = 24;
            this.closeAllDocumentsItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_close_all_tabs;
            this.closeAllDocumentsItem.ItemShortcut = new DevExpress.XtraBars.BarShortcut(((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Shift) | System.Windows.Forms.Keys.W));
            this.closeAllDocumentsItem.Name = "closeAllDocumentsItem";
            this.closeAllDocumentsItem.ShowItemShortcut = DevExpress.Utils.DefaultBoolean.True;
            this.closeAllDocumentsItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.closeAllDocumentsItem_ItemClick);
            // 
            // preferencesBarButtonItem
            // 
            this.preferencesBarButtonItem.Caption = "Preferences...";
            this.preferencesBarButtonItem.Id = 15;
            this.preferencesBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_preferences;
            this.preferencesBarButtonItem.Name = "preferencesBarButtonItem";
            this.preferencesBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barButtonItem12_ItemClick);
            // 
            // exitBarButtonItem
            // 
            this.exitBarButtonItem.Caption = "Exit";
            this.exitBarButtonItem.Id = 16;
            this.exitBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_exit;
            this.exitBarButtonItem.ItemShortcut = new DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Alt | System.Windows.Forms.Keys.F4));
            this.exitBarButtonItem.Name = "exitBarButtonItem";
            this.exitBarButtonItem.ShowItemShortcut = DevExpress.Utils.DefaultBoolean.True;
            this.exitBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.barButtonItem13_ItemClick);
            // 
            // ribbon
            // 
            this.ribbon.ApplicationButtonDropDownControl = this.applicationMenu1;
            this.ribbon.ApplicationButtonText = "File";
            this.ribbon.Controller = this.barAndDockingController1;
            this.ribbon.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.False;
            this.ribbon.ExpandCollapseItem.Id = 0;
            this.ribbon.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.ribbon.Items.AddRange(new DevExpress.XtraBars.BarItem[] {
            this.ribbon.ExpandCollapseItem,
            this.ribbon.SearchEditItem,
            this.homeTabSaveAsButton,
            this.homeTabSaveButton,
            this.homeTabPrintButton,
            this.homeTabFileInfoButton,
            this.homeTabInspectButton,
            this.barButtonGroup1,
            this.upgradeBarButtonItem,
            this.newWindowBarButtonItem,
            this.preferencesBarButtonItem,
            this.exitBarButtonItem,
            this.barButtonItem14,
            this.openFileButtonItem,
            this.helpAboutBarButtonItem,
            this.helpUserManualBarButtonItem,
            this.helpCheckForUpdatesBarButtonItem,
            this.helpSupportedTypesBarButtonItem,
            this.closeBarButton,
            this.closeAllDocumentsItem,
            this.updateButton,
            this.exportFileInfoButton,
            this.helpUpgradeBarButtonItem,
            this.convertFilesBarButtonItem,
            this.helpUpgradeMajorVersion});
            this.ribbon.Location = new System.Drawing.Point(0, 0);
            this.ribbon.MaxItemId = 31;
            this.ribbon.MdiMergeStyle = DevExpress.XtraBars.Ribbon.RibbonMdiMergeStyle.Always;
            this.ribbon.Name = "ribbon";
            this.ribbon.PageHeaderItemLinks.Add(this.barButtonGroup1);
            this.ribbon.Pages.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPage[] {
            this.ribbonPage1});
            this.ribbon.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2013;
            this.ribbon.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.True;
            this.ribbon.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.False;
            this.ribbon.ShowQatLocationSelector = false;
            this.ribbon.ShowToolbarCustomizeItem = false;
            this.ribbon.Size = new System.Drawing.Size(1022, 121);
            this.ribbon.Toolbar.ShowCustomizeItem = false;
            this.ribbon.ShowCustomizationMenu += new DevExpress.XtraBars.Ribbon.RibbonCustomizationMenuEventHandler(this.ribbon_ShowCustomizationMenu);
            // 
            // barAndDockingController1
            // 
            this.barAndDockingController1.AppearancesRibbon.FormCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.barAndDockingController1.AppearancesRibbon.FormCaption.Options.UseFont = true;
            this.barAndDockingController1.PropertiesBar.AllowLinkLighting = false;
            this.barAndDockingController1.PropertiesDocking.ViewStyle = DevExpress.XtraBars.Docking2010.Views.DockingViewStyle.Light;
            // 
            // homeTabSaveAsButton
            // 
            this.homeTabSaveAsButton.Caption = "Save As";
            this.homeTabSaveAsButton.Id = 2;
            this.homeTabSaveAsButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_save_as;
            this.homeTabSaveAsButton.Name = "homeTabSaveAsButton";
            // 
            // homeTabSaveButton
            // 
            this.homeTabSaveButton.Caption = "Save";
            this.homeTabSaveButton.Id = 3;
            this.homeTabSaveButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_save;
            this.homeTabSaveButton.Name = "homeTabSaveButton";
            // 
            // homeTabPrintButton
            // 
            this.homeTabPrintButton.Caption = "Print";
            this.homeTabPrintButton.Id = 4;
            this.homeTabPrintButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_print;
            this.homeTabPrintButton.Name = "homeTabPrintButton";
            // 
            // homeTabFileInfoButton
            // 
            this.homeTabFileInfoButton.Caption = "File Info";
            this.homeTabFileInfoButton.Id = 5;
            this.homeTabFileInfoButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_info;
            this.homeTabFileInfoButton.ItemShortcut = new DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.I));
            this.homeTabFileInfoButton.Name = "homeTabFileInfoButton";
            this.homeTabFileInfoButton.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.homeTabFileInfoButton_ItemClick);
            // 
            // homeTabInspectButton
            // 
            this.homeTabInspectButton.Caption = "Inspect";
            this.homeTabInspectButton.Id = 6;
            this.homeTabInspectButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_view;
            this.homeTabInspectButton.ItemShortcut = new DevExpress.XtraBars.BarShortcut(((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Shift) | System.Windows.Forms.Keys.I));
            this.homeTabInspectButton.Name = "homeTabInspectButton";
            this.homeTabInspectButton.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.homeTabHexButton_ItemClick);
            // 
            // barButtonGroup1
            // 
            this.barButtonGroup1.Caption = "barButtonGroup1";
            this.barButtonGroup1.Id = 8;
            this.barButtonGroup1.ItemLinks.Add(this.barButtonItem14);
            this.barButtonGroup1.ItemLinks.Add(this.upgradeBarButtonItem);
            this.barButtonGroup1.ItemLinks.Add(this.updateButton);
            this.barButtonGroup1.Name = "barButtonGroup1";
            // 
            // barButtonItem14
            // 
            this.barButtonItem14.ActAsDropDown = true;
            this.barButtonItem14.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown;
            this.barButtonItem14.Caption = "Help";
            this.barButtonItem14.DropDownControl = this.helpMenu;
            this.barButtonItem14.Id = 17;
            this.barButtonItem14.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.False;
            this.barButtonItem14.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_help_white;
            this.barButtonItem14.ItemAppearance.Disabled.ForeColor = System.Drawing.Color.White;
            this.barButtonItem14.ItemAppearance.Disabled.Options.UseForeColor = true;
            this.barButtonItem14.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.White;
            this.barButtonItem14.ItemAppearance.Hovered.Options.UseForeColor = true;
            this.barButtonItem14.ItemAppearance.Normal.ForeColor = System.Drawing.Color.White;
            this.barButtonItem14.ItemAppearance.Normal.Options.UseForeColor = true;
            this.barButtonItem14.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.White;
            this.barButtonItem14.ItemAppearance.Pressed.Options.UseForeColor = true;
            this.barButtonItem14.Name = "barButtonItem14";
            this.barButtonItem14.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText;
            // 
            // helpMenu
            // 
            this.helpMenu.ItemLinks.Add(this.helpUpgradeBarButtonItem);
            this.helpMenu.ItemLinks.Add(this.helpUpgradeMajorVersion);
            this.helpMenu.ItemLinks.Add(this.helpSupportedTypesBarButtonItem);
            this.helpMenu.ItemLinks.Add(this.helpCheckForUpdatesBarButtonItem);
            this.helpMenu.ItemLinks.Add(this.helpUserManualBarButtonItem);
            this.helpMenu.ItemLinks.Add(this.helpAboutBarButtonItem);
            this.helpMenu.Name = "helpMenu";
            this.helpMenu.Ribbon = this.ribbon;
            // 
            // helpUpgradeBarButtonItem
            // 
            this.helpUpgradeBarButtonItem.Caption = "Register File Viewer Plus...";
            this.helpUpgradeBarButtonItem.Id = 28;
            this.helpUpgradeBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_checked;
            this.helpUpgradeBarButtonItem.Name = "helpUpgradeBarButtonItem";
            this.helpUpgradeBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.helpUpgradeBarButtonItem_ItemClick);
            // 
            // helpUpgradeMajorVersion
            // 
            this.helpUpgradeMajorVersion.Caption = "Upgrade File Viewer Plus";
            this.helpUpgradeMajorVersion.Id = 30;
            this.helpUpgradeMajorVersion.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_upgrade;
            this.helpUpgradeMajorVersion.Name = "helpUpgradeMajorVersion";
            this.helpUpgradeMajorVersion.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
            this.helpUpgradeMajorVersion.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.helpUpgradeMajorVersion_ItemClick);
            // 
            // helpSupportedTypesBarButtonItem
            // 
            this.helpSupportedTypesBarButtonItem.Caption = "Supported file types";
            this.helpSupportedTypesBarButtonItem.Id = 22;
            this.helpSupportedTypesBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_supported_file_types;
            this.helpSupportedTypesBarButtonItem.Name = "helpSupportedTypesBarButtonItem";
            this.helpSupportedTypesBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.helpSupportedTypesBarButtonItem_ItemClick);
            // 
            // helpCheckForUpdatesBarButtonItem
            // 
            this.helpCheckForUpdatesBarButtonItem.Caption = "Check for updates...";
            this.helpCheckForUpdatesBarButtonItem.Id = 21;
            this.helpCheckForUpdatesBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_check_for_updates2;
            this.helpCheckForUpdatesBarButtonItem.Name = "helpCheckForUpdatesBarButtonItem";
            this.helpCheckForUpdatesBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.helpCheckForUpdatesBarButtonItem_ItemClick);
            // 
            // helpUserManualBarButtonItem
            // 
            this.helpUserManualBarButtonItem.Caption = "User Manual";
            this.helpUserManualBarButtonItem.Id = 20;
            this.helpUserManualBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_user_manual2;
            this.helpUserManualBarButtonItem.Name = "helpUserManualBarButtonItem";
            this.helpUserManualBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.helpUserManualBarButtonItem_ItemClick);
            // 
            // helpAboutBarButtonItem
            // 
            this.helpAboutBarButtonItem.Caption = "About";
            this.helpAboutBarButtonItem.Id = 19;
            this.helpAboutBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_about;
            this.helpAboutBarButtonItem.Name = "helpAboutBarButtonItem";
            this.helpAboutBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.helpAboutBarButtonItem_ItemClick);
            // 
            // upgradeBarButtonItem
            // 
            this.upgradeBarButtonItem.Caption = "Upgrade";
            this.upgradeBarButtonItem.Id = 9;
            this.upgradeBarButtonItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
            this.upgradeBarButtonItem.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_checked;
            this.upgradeBarButtonItem.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.None;
            this.upgradeBarButtonItem.ItemAppearance.Hovered.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(76)))), ((int)(((byte)(175)))), ((int)(((byte)(80)))));
            this.upgradeBarButtonItem.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.White;
            this.upgradeBarButtonItem.ItemAppearance.Hovered.Options.UseBackColor = true;
            this.upgradeBarButtonItem.ItemAppearance.Hovered.Options.UseForeColor = true;
            this.upgradeBarButtonItem.ItemAppearance.Normal.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(67)))), ((int)(((byte)(160)))), ((int)(((byte)(71)))));
            this.upgradeBarButtonItem.ItemAppearance.Normal.ForeColor = System.Drawing.Color.White;
            this.upgradeBarButtonItem.ItemAppearance.Normal.Options.UseBackColor = true;
            this.upgradeBarButtonItem.ItemAppearance.Normal.Options.UseForeColor = true;
            this.upgradeBarButtonItem.ItemAppearance.Pressed.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(67)))), ((int)(((byte)(160)))), ((int)(((byte)(71)))));
            this.upgradeBarButtonItem.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.White;
            this.upgradeBarButtonItem.ItemAppearance.Pressed.Options.UseBackColor = true;
            this.upgradeBarButtonItem.ItemAppearance.Pressed.Options.UseForeColor = true;
            this.upgradeBarButtonItem.Name = "upgradeBarButtonItem";
            this.upgradeBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText;
            this.upgradeBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
            this.upgradeBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.upgradeBarButtonItem_ItemClick);
            // 
            // updateButton
            // 
            this.updateButton.Caption = "Update";
            this.updateButton.Id = 26;
            this.updateButton.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.True;
            this.updateButton.ImageOptions.SvgImage = global::fvp3.Properties.Resources.icons8_check_for_updates2;
            this.updateButton.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.None;
            this.updateButton.ItemAppearance.Hovered.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(3)))), ((int)(((byte)(155)))), ((int)(((byte)(229)))));
            this.updateButton.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.White;
            this.updateButton.ItemAppearance.Hovered.Options.UseBackColor = true;
            this.updateButton.ItemAppearance.Hovered.Options.UseForeColor = true;
            this.updateButton.ItemAppearance.Normal.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(2)))), ((int)(((byte)(136)))), ((int)(((byte)(209)))));
            this.updateButton.ItemAppearance.Normal.ForeColor = System.Drawing.Color.White;
            this.updateButton.ItemAppearance.Normal.Options.UseBackColor = true;
            this.updateButton.ItemAppearance.Normal.Options.UseForeColor = true;
            this.updateButton.ItemAppearance.Pressed.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(2)))), ((int)(((byte)(136)))), ((int)(((byte)(209)))));
            this.updateButton.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.White;
            this.updateButton.ItemAppearance.Pressed.Options.UseBackColor = true;
            this.updateButton.ItemAppearance.Pressed.Options.UseForeColor = true;
            this.updateButton.Name = "updateButton";
            this.updateButton.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText;
            this.updateButton.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
            this.updateButton.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.updateButton_ItemClick);
            // 
            // ribbonPage1
            // 
            this.ribbonPage1.Groups.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPageGroup[] {
            this.ribbonPageGroup1});
            this.ribbonPage1.Name = "ribbonPage1";
            this.ribbonPage1.Text = "Home";
            // 
            // ribbonPageGroup1
            // 
            this.ribbonPageGroup1.ItemLinks.Add(this.homeTabFileInfoButton);
            this.ribbonPageGroup1.ItemLinks.Add(this.homeTabInspectButton);
            this.ribbonPageGroup1.ItemLinks.Add(this.homeTabSaveButton);
            this.ribbonPageGroup1.ItemLinks.Add(this.homeTabSaveAsButton);
            this.ribbonPageGroup1.ItemLinks.Add(this.homeTabPrintButton);
            this.ribbonPageGroup1.MergeOrder = 0;
            this.ribbonPageGroup1.Name = "ribbonPageGroup1";
            this.ribbonPageGroup1.Text = "Common";
            // 
            // recentDocumentsPopupControlContainer1
            // 
            this.recentDocumentsPopupControlContainer1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.recentDocumentsPopupControlContainer1.Controls.Add(this.recentDocumentsXtraScrollableControl);
            this.recentDocumentsPopupControlContainer1.Location = new System.Drawing.Point(781, 591);
            this.recentDocumentsPopupControlContainer1.Name = "recentDocumentsPopupControlContainer1";
            this.recentDocumentsPopupControlContainer1.Ribbon = this.ribbon;
            this.recentDocumentsPopupControlContainer1.Size = new System.Drawing.Size(229, 164);
            this.recentDocumentsPopupControlContainer1.TabIndex = 2;
            this.recentDocumentsPopupControlContainer1.Visible = false;
            // 
            // recentDocumentsXtraScrollableControl
            // 
            this.recentDocumentsXtraScrollableControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.recentDocumentsXtraScrollableControl.Location = new System.Drawing.Point(0, 0);
            this.recentDocumentsXtraScrollableControl.Name = "recentDocumentsXtraScrollableControl";
            this.recentDocumentsXtraScrollableControl.Size = new System.Drawing.Size(229, 164);
            this.recentDocumentsXtraScrollableControl.TabIndex = 0;
            // 
            // defaultLookAndFeel1
            // 
            this.defaultLookAndFeel1.LookAndFeel.SkinName = "FVP3 Blue";
            // 
            // documentManager1
            // 
            this.documentManager1.BarAndDockingController = this.barAndDockingController1;
            this.documentManager1.MdiParent = this;
            this.documentManager1.MenuManager = this.ribbon;
            this.documentManager1.View = this.tabbedView1;
            this.documentManager1.ViewCollection.AddRange(new DevExpress.XtraBars.Docking2010.Views.BaseView[] {
            this.tabbedView1});
            this.documentManager1.DocumentActivate += new DevExpress.XtraBars.Docking2010.Views.DocumentEventHandler(this.documentManager1_DocumentActivate);
            this.documentManager1.ViewChanging += new DevExpress.XtraBars.Docking2010.ViewEventHandler(this.documentManager1_ViewChanging);
            // 
            // tabbedView1
            // 
            this.tabbedView1.DocumentGroupProperties.ClosePageButtonShowMode = DevExpress.XtraTab.ClosePageButtonShowMode.InActiveTabPageHeader;
            this.tabbedView1.DocumentProperties.AllowFloat = false;
            // 
            // MainForm
            // 
            this.AllowDrop = true;
            this.Appearance.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(218)))), ((int)(((byte)(218)))), ((int)(((byte)(218)))));
            this.Appearance.Options.UseForeColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1022, 767);
            this.Controls.Add(this.recentDocumentsPopupControlContainer1);
            this.Controls.Add(this.ribbon);
            this.IsMdiContainer = true;
            this.Name = "MainForm";
            this.Ribbon = this.ribbon;
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "File Viewer Plus";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.Shown += new System.EventHandler(this.MainForm_Shown);
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.MainForm_DragDrop);
            this.DragEnter += new System.Windows.Forms.DragEventHandler(this.MainForm_DragEnter);
            ((System.ComponentModel.ISupportInitialize)(this.applicationMenu1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ribbon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.barAndDockingController1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.helpMenu)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.recentDocumentsPopupControlContainer1)).EndInit();
            this.recentDocumentsPopupControlContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.documentManager1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabbedView1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private DevExpress.LookAndFeel.DefaultLookAndFeel defaultLookAndFeel1;
        private DevExpress.XtraBars.Docking2010.DocumentManager documentManager1;
        private DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView tabbedView1;
        private DevExpress.XtraBars.Ribbon.ApplicationMenu applicationMenu1;
        private DevExpress.XtraBars.BarAndDockingController barAndDockingController1;
        private DevExpress.XtraBars.Ribbon.RibbonControl ribbon;
        private DevExpress.XtraBars.BarButtonItem homeTabSaveAsButton;
        private DevExpress.XtraBars.BarButtonItem homeTabSaveButton;
        private DevExpress.XtraBars.BarButtonItem homeTabPrintButton;
        private DevExpress.XtraBars.BarButtonItem homeTabFileInfoButton;
        private DevExpress.XtraBars.BarButtonItem homeTabInspectButton;
        private DevExpress.XtraBars.BarButtonGroup barButtonGroup1;
        private DevExpress.XtraBars.BarButtonItem upgradeBarButtonItem;
        private DevExpress.XtraBars.Ribbon.RibbonPage ribbonPage1;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ribbonPageGroup1;
        private DevExpress.XtraBars.BarButtonItem newWindowBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem preferencesBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem exitBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem barButtonItem14;
        private DevExpress.XtraBars.BarButtonItem openFileButtonItem;
        private DevExpress.XtraBars.BarButtonItem helpUserManualBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem helpSupportedTypesBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem helpCheckForUpdatesBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem helpAboutBarButtonItem;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private DevExpress.XtraBars.BarButtonItem closeBarButton;
        private DevExpress.XtraBars.BarButtonItem closeAllDocumentsItem;
        private SkinRegistration skinRegistration1;
        private DevExpress.XtraBars.PopupMenu helpMenu;
        private DevExpress.XtraBars.BarButtonItem updateButton;
        private DevExpress.XtraBars.BarButtonItem exportFileInfoButton;
        private DevExpress.XtraBars.BarButtonItem helpUpgradeBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem convertFilesBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem helpUpgradeMajorVersion;
        private DevExpress.XtraBars.PopupControlContainer recentDocumentsPopupControlContainer1;
        private DevExpress.XtraEditors.XtraScrollableControl recentDocumentsXtraScrollableControl;
    }
}
