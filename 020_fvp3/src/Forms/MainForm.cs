/*
 * Hosts every opened file as a tab of a DevExpress tabbed MDI view, picks a viewer form from the
 * detected file type, and falls back to an unknown-file view when no viewer accepts the file.
 * Files come from the open dialog, drag and drop, the command line, the recent-documents pane and
 * the home tab, and all of these lead into the private OpenFile; some viewers finish later through
 * FileOpenedCallback. A single home tab is kept whenever no other tab is open, and the ribbon
 * buttons are refreshed after opens, closes and tab activation. The form also runs license
 * prompts, update checks, staging of the updater, and preferences with an optional restart, and
 * saves window placement and recent documents on close. Globals.AllowDragAndDrop is switched off
 * around most modal dialogs, so drops are ignored while one of them is open.
 */
using DevExpress.Utils;
using DevExpress.Utils.Svg;
using DevExpress.XtraBars;
using DevExpress.XtraBars.Docking2010;
using DevExpress.XtraBars.Docking2010.Views;
using DevExpress.XtraBars.Docking2010.Views.Tabbed;
using DevExpress.XtraBars.Ribbon;
using DevExpress.XtraEditors;
using fvp3.Controls;
using fvp3.Data;
using fvp3.Helper;
using fvp3.Lic;
using fvp3.Misc;
using fvp3.Task;
using fvp3.Update;
using fvp3.Util;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace fvp3.Forms
{
    public partial class MainForm : RibbonForm, IHomeOperations, IFileOpenedCallbacks, IUpdateHelperCallbacks
    {
        /// <summary>
        /// Records open-file events with their outcome (opened, canceled or not opened), together
        /// with the file type and the current license state.
        /// </summary>
        private GAHelper gaHelper;
        /// <summary>
        /// Last result passed to UpdateCheckComplete, read later by the Update button and by the
        /// major-version Help item. It is null before any check finishes, and each later check
        /// overwrites it, even with null.
        /// </summary>
        private UpdateData updateData;

        // For temporary use when opening generic http web pages (DICOM files saved as PDFs)
        private string ninjaHackDicomEncapsulatedPdfPath;

        /// <summary>
        /// Windows API that trims the working set of a process; it is called only through
        /// MinimizeFootprint, which ignores a missing DLL.
        /// </summary>
        [DllImport("psapi.dll")]
        private static extern int EmptyWorkingSet(IntPtr hwProc);

        /// <summary>
        /// Builds the designer layout, then overrides the skin, colors, merge order and captions.
        /// The skin is chosen and SetGlobalSkinModifications runs before any color is applied,
        /// because the color branches below test the skin that is actually current rather than the
        /// stored setting.
        /// </summary>
        public MainForm()
        {
            InitializeComponent();
            gaHelper = new GAHelper();
            string skinName;
            // A Skin setting of 1 selects the dark skin; any other value, including 0, uses the
            // blue skin.
            if (Globals.GlobalSettings.Skin == 1)
            {
                skinName = "FVP3 Dark";
            }
            else
            {
                skinName = "FVP3 Blue";
            }
            defaultLookAndFeel1.LookAndFeel.SkinName = skinName;

            // https://www.devexpress.com/Support/Center/Question/Details/Q270287/skin-gets-darker-as-you-select-different-skins
            SkinHelper.SetGlobalSkinModifications();

            // Colors are chosen by the skin name SkinHelper reports, so if neither custom skin is
            // active both branches are skipped and the designer colors stay.
            if (SkinHelper.CurrentSkinName() == "FVP3 Blue")
            {
                // Docking2010 view color
                tabbedView1.Appearance.BackColor = Color.FromArgb(238, 238, 238);
                recentDocumentsXtraScrollableControl.BackColor = Color.FromArgb(250, 250, 250);

            } else if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                // Custom colors here
                tabbedView1.Appearance.BackColor = Globals.DarkSkinBackground;
                recentDocumentsXtraScrollableControl.BackColor = Color.FromArgb(48, 48, 48);
                updateButton.ItemAppearance.Normal.BackColor = Globals.DarkSkinBlue;
                updateButton.ItemAppearance.Hovered.BackColor = Globals.DarkSkinBlueLight;
                updateButton.ItemAppearance.Pressed.BackColor = Globals.DarkSkinBlue;

                // In the dark skin the Help button stops using the white fore color set in the
                // designer for all four states and turns off SVG colorization, so the skin's text
                // color and the icon's own colors are used.
                barButtonItem14.ItemAppearance.Normal.Options.UseForeColor = false;
                barButtonItem14.ItemAppearance.Disabled.Options.UseForeColor = false;
                barButtonItem14.ItemAppearance.Hovered.Options.UseForeColor = false;
                barButtonItem14.ItemAppearance.Pressed.Options.UseForeColor = false;
                barButtonItem14.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.None;
            }
            // These values place the buttons when child ribbons merge into the main ribbon, which
            // the designer sets to merge always: file info and inspect first, save and save-as
            // next, print last.
            homeTabFileInfoButton.MergeOrder = 0;
            homeTabInspectButton.MergeOrder = 0;
            homeTabSaveAsButton.MergeOrder = 1;
            homeTabSaveButton.MergeOrder = 1;
            homeTabPrintButton.MergeOrder = 2;
            // Captions set here come from the localized resources and replace the English text the
            // designer assigned.
            ribbon.ApplicationButtonText = Resources.strings.File;
            newWindowBarButtonItem.Caption = Resources.strings.MenuNewWindow;
            openFileButtonItem.Caption = Resources.strings.MenuOpenAFile;
            closeBarButton.Caption = Resources.strings.Close;
            closeAllDocumentsItem.Caption = Resources.strings.CloseAllTabs;
            exportFileInfoButton.Caption = Resources.strings.MenuExportFileInfo + "...";
            convertFilesBarButtonItem.Caption = Resources.strings.HomeConvertFiles + "...";
            preferencesBarButtonItem.Caption = Resources.strings.MenuPreferences;
            exitBarButtonItem.Caption = Resources.strings.MenuExit;
            ribbonPage1.Text = Resources.strings.RibbonPageHome;
            ribbonPageGroup1.Text = Resources.strings.RibbonPageCommon;
            homeTabSaveButton.Caption = Resources.strings.Save;
            homeTabSaveAsButton.Caption = Resources.strings.SaveAs;
            homeTabPrintButton.Caption = Resources.strings.Print;
            homeTabFileInfoButton.Caption = Resources.strings.FileInfo;
            homeTabInspectButton.Caption = Resources.strings.InspectView;
            barButtonItem14.Caption = Resources.strings.Help;
            helpUserManualBarButtonItem.Caption = Resources.strings.HelpUserManual + "...";
            helpSupportedTypesBarButtonItem.Caption = Resources.strings.HelpSupportedFileTypes + "...";
            helpCheckForUpdatesBarButtonItem.Caption = Resources.strings.HelpCheckForUpdates;
            helpAboutBarButtonItem.Caption = Resources.strings.HelpAbout + "...";
            // The upgrade button's green shades come from SkinHelper at startup and replace the
            // fixed colors from the designer.
            upgradeBarButtonItem.ItemAppearance.Normal.BackColor = SkinHelper.GreenPrimaryColor();
            upgradeBarButtonItem.ItemAppearance.Hovered.BackColor = SkinHelper.GreenAccentColor();
            upgradeBarButtonItem.ItemAppearance.Pressed.BackColor = SkinHelper.GreenPrimaryColor();
            // In single-window mode the New Window item is hidden; that item starts another
            // process of the app.
            if (Globals.GlobalSettings.SingleWindowMode)
            {
                newWindowBarButtonItem.Visibility = BarItemVisibility.Never;
            }
            updateButton.Caption = Resources.strings.UpdateDetailsUpdateButton;
            upgradeBarButtonItem.Caption = Resources.strings.RegisterButton + " ";
            helpUpgradeBarButtonItem.Caption = Resources.strings.RegFormTitle + "...";
        }

        /// <summary>
        /// Adds the home tab unless one already exists, so there is at most one. The tab cannot
        /// float, be reordered or be closed, and HandleDocumentClosing also cancels any close aimed
        /// at it.
        /// </summary>
        private void loadHomeControl()
        {
            if (tabbedView1.Documents != null)
            {
                // Scans a snapshot of the tabs; finding any HomeControl ends the method without
                // adding a second one.
                var docs = tabbedView1.Documents.ToArray();
                for (int i = docs.Length - 1; i >= 0; i--)
                {
                    var doc = docs[i];
                    if (doc.Control is HomeControl)
                    {
                        return;
                    }
                }
            }
            
            // The HomeControl receives this form, so its actions arrive through the
            // IHomeOperations methods of this class.
            Document document = tabbedView1.AddDocument(new HomeControl(this)) as Document;
            document.Properties.AllowFloat = DevExpress.Utils.DefaultBoolean.False;
            document.Properties.AllowTabReordering = DevExpress.Utils.DefaultBoolean.False;
            document.Properties.AllowClose = DevExpress.Utils.DefaultBoolean.False;
            document.Caption = Resources.strings.HomeStart;
            // A missing or unreadable icon resource only costs the tab its image; the error goes
            // to the console and the tab is still added.
            try
            {
                Stream imageStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("fvp3.Resources.icons8-start.svg");
                document.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(imageStream);
                document.ImageOptions.SvgImageSize = new Size(16, 16);
            }
            catch (Exception ex)
            {
                Console.WriteLine("Error:" + ex.Message);
            }
        }

        /// <summary>
        /// Runs before the form is first shown. DPI is read first because setWindowPosition and the
        /// menu pane width use scaled values; placement follows, then the home tab and the initial
        /// button states.
        /// </summary>
        private void MainForm_Load(object sender, EventArgs e)
        {
            // Do this to avoid subpixel rendering imprecisions once on initial app load
            this.setGlobalDpi();

            setWindowPosition();

            // Load the home tab, first time only
            if (Environment.GetCommandLineArgs().Length == 1)
            {
                // The first command-line element is the program itself, so a length of 1 means no
                // file was passed. With a file, MainForm_Shown opens it and loads the home tab
                // only if that file is missing.
                loadHomeControl();
            }

            // All five Home buttons start disabled; documentManager1_DocumentActivate sets them
            // again each time a tab is activated.
            homeTabSaveAsButton.Enabled = false;
            homeTabSaveButton.Enabled = false;
            homeTabPrintButton.Enabled = false;
            homeTabFileInfoButton.Enabled = false;
            homeTabInspectButton.Enabled = false;
            // Closing decides whether a tab may go away; closed restores the home tab when the
            // view becomes empty and refreshes the buttons.
            tabbedView1.DocumentClosing += new DocumentCancelEventHandler(HandleDocumentClosing);
            tabbedView1.DocumentClosed += new DocumentEventHandler(HandleDocumentClosed);
            updateUiButtonStates();

            // The pane starts at a scaled 300; refreshRecentDocuments later sets it to 240 or 320
            // depending on whether any recents exist.
            applicationMenu1.RightPaneWidth = DpiUtils.GetScaledDpiValue(300);

            // Clean temp cache
            FileUtils.CleanTempCache();
            // Both temp caches are cleaned at startup, before any open writes a preview or other
            // output into the temp cache.
            FileUtils.CleanTempPublicCache();
        }

        /// <summary>
        /// Restores the maximized flag and ribbon minimization, then the saved bounds if
        /// WindowUtils accepts them. The bounds are stored unscaled by MainForm_FormClosing and
        /// scaled back here with GetScaledDpiValue, its counterpart, so they follow the DPI of this
        /// run.
        /// </summary>
        private void setWindowPosition()
        {
            if (Globals.LocalSettings.WindowMaximized)
            {
                WindowState = FormWindowState.Maximized;
            }

            if (Globals.LocalSettings.RibbonMinimized)
            {
                ribbon.Minimized = true;
            }

            // Edge case: Launch default size window if user's last output to a 2nd monitor & no longer has that
            if (WindowUtils.AreSafeWindowDimensions
                (
                    DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowWidth),
                    DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowHeight),
                    DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowX),
                    DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowY)
                )
                )
            {
                // A manual start position is needed; otherwise the CenterScreen value from the
                // designer would replace the Location set next.
                StartPosition = FormStartPosition.Manual;
                Size = new Size(DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowWidth), DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowHeight));
                Location = new Point(DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowX), DpiUtils.GetScaledDpiValue(Globals.LocalSettings.WindowY));
            }
            else
            {
                // Set to reasonable default size within the screen's available working area
                StartPosition = FormStartPosition.Manual;

                // The fallback starts from 1024 by 768, scaled, and GetSafeDpiScaledWindowSize
                // returns the location (Item1) and size (Item2) to use.
                int defaultSafeWidthToUse = DpiUtils.GetScaledDpiValue(1024);
                int defaultSafeHeightToUse = DpiUtils.GetScaledDpiValue(768);

                var safeWindow = WindowUtils.GetSafeDpiScaledWindowSize(defaultSafeWidthToUse, defaultSafeHeightToUse);
                Location = safeWindow.Item1;
                Size = safeWindow.Item2;
            }
        }

        /// <summary>
        /// The home tab is always kept. A file viewer's CloseFile has the final say: when it
        /// returns false the close is cancelled and TearDown is skipped, so the viewer stays
        /// usable. TearDown runs only once the close is accepted. Any other tab closes without
        /// checks.
        /// </summary>
        public void HandleDocumentClosing(object sender, DocumentCancelEventArgs e)
        {
            if (e.Document.Control is HomeControl)
            {
                e.Cancel = true;
                return;
            }

            if (e.Document.Control is IFileTypeOpener)
            {
                IFileTypeOpener currentFile = (IFileTypeOpener)e.Document.Control;
                if (!currentFile.CloseFile())
                {
                    e.Cancel = true;
                    return;
                }
                currentFile.TearDown();
            }
        }

        /// <summary>
        /// After any close, an empty view gets the home tab back; then the buttons are refreshed
        /// and the working set is trimmed.
        /// </summary>
        public void HandleDocumentClosed(object sender, DocumentEventArgs e)
        {
            // Final document closed
            if (tabbedView1.Documents.ToArray().Length == 0)
            {
                loadHomeControl();
            }
            updateUiButtonStates();
            MinimizeFootprint();
        }

        /// <summary>
        /// To assist in situations where the file id library does not have an internal id for the file (e.g. modern office files, semi-archaic macintosh image files and more)
        /// then use the file extension to determine a choice.
        /// This technique is primarily for the TrID library to determine a file type in the event the file ID library cannot determine the file type.
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        private FileType identifyFileType(string filePath)
        {
            // Takes the first entry of the identification list, and an empty list means unknown.
            // If identification throws, the extension lookup is tried, and if that throws as well
            // the result stays unknown, so this method returns a type in every case instead of
            // throwing.
            try
            {
                List<int> fileTypeList = Globals.FvpFileIdUtil.IdentifyFile(filePath, 5);

                if (fileTypeList.Count == 0)
                {
                    return FileType.unknown;
                }
                else
                {
                    return FileType.GetFileType(fileTypeList[0]);
                }
            }
            catch (Exception)
            {
                FileType ft = FileType.unknown;

                try
                {
                    ft = Globals.FvpFileIdUtil.IdentifyFileByExtension(filePath);
                }
                catch (Exception)
                {
                    // Fall through
                }
                return ft;
            }
        }

        /// <summary>
        /// Drops are ignored while the modal open dialog is showing; the flag is restored before
        /// the chosen file is opened. A cancelled dialog opens nothing.
        /// </summary>
        public void DoOpenFile()
        {
            Globals.AllowDragAndDrop = false;

            DialogResult dialogResult = openFileDialog1.ShowDialog(this);

            Globals.AllowDragAndDrop = true;

            if (dialogResult == DialogResult.OK)
            {
                OpenFile(openFileDialog1.FileName, identifyFileType(openFileDialog1.FileName));
            }
        }

        /// <summary>
        /// Public entry that detects the type first; drag and drop, recent documents, the command
        /// line and the register flow all call it.
        /// </summary>
        public void OpenFile(string filePath)
        {
            OpenFile(filePath, identifyFileType(filePath));
        }

        /// <summary>
        /// Checks existence, reuses an open tab for the same path, sends fvp preset files to batch
        /// conversion, then picks a viewer by license state and type, testing the branches in
        /// order. An OK result shows the form, unless requiresDocking leaves that to
        /// FileOpenedCallback; Cancel ends the open; any other result falls back to the
        /// unknown-file view, except the DICOM case, which retries as PDF.
        /// </summary>
        private void OpenFile(string filePath, FileType fileType)
        {
            MulticoreJitUtils.StartProfile("OpenFile");
            // A missing file is also removed from recent documents, so a stale entry picked from
            // the menu disappears after the error.
            if (!FileUtils.FileExists(filePath))
            {
                RecentDocumentsHelper.RemoveRecentDocument(filePath);
                XtraMessageBox.Show(Resources.strings.ErrorFileDoesNotExist3.Replace("{0}", filePath), Resources.strings.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // Never open the same file twice
            if (!FileTypeCategory.Custom.Equals(fileType.Category))
            {
                // Types in the Custom category skip this check and can be opened twice. Paths
                // compare case-insensitively: "C:\Docs\A.txt" and "c:\docs\a.TXT" activate the
                // existing tab instead of opening a second one.
                var docs = tabbedView1.Documents.ToArray();
                for (int i = docs.Length - 1; i >= 0; i--)
                {
                    var doc = docs[i];
                    if (doc.Control is IFileTypeOpener)
                    {
                        IFileTypeOpener currentFile = (IFileTypeOpener)doc.Control;
                        if (!string.IsNullOrEmpty(currentFile.GetCurrentFilePath()) && currentFile.GetCurrentFilePath().Equals(filePath, StringComparison.OrdinalIgnoreCase))
                        {
                            tabbedView1.ActivateDocument(doc.Control);
                            return;
                        }
                    }
                }
            }

            // Detect .fvp multi-convert preset file and launch batch
            var extension = FileUtils.GetFileExtensionWithoutDot(filePath);
            // A file with the fvp extension, in any letter case, opens the batch conversion form
            // with that file as its presets instead of a viewer. Recents and event tracking are
            // not updated for it here.
            if (!string.IsNullOrEmpty(extension) && extension.Equals("fvp", StringComparison.InvariantCultureIgnoreCase))
            {
                DoConvertMultipleFiles(filePath);
                return;
            }

            // The wait cursor covers the whole synchronous open and is restored in the finally
            // block, including on the early returns and on exceptions below.
            Cursor previousCursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;

            try
            {
                Form childForm = null;

                bool requiresDocking = false;

                // An expired license takes precedence over every type branch: any identified type
                // gets the RegisterToViewForm, while an unknown type creates no form and still
                // reaches the unknown-file view.
                if (LicenseState.Expired.Equals(Globals.LicenseStateFvp) && !fileType.Equals(FileType.unknown))
                {
                    childForm = new RegisterToViewForm();
                }
                else if (FileType.custom_source_html.Equals(fileType))
                {
                    // The custom source HTML type is relabelled as html and opened in
                    // SourceCodeForm, not in the Web branch.
                    MulticoreJitUtils.StartProfile("Source");
                    fileType = FileType.html;
                    childForm = new SourceCodeForm();
                }
                else if (fileType.Equals(FileType.pages) || fileType.Equals(FileType.key))
                {
                    // https://github.com/libyal/dtformats/blob/main/documentation/Apple%20iWork%20file%20formats.asciidoc#13-wwdc-2020
                    // There's an embedded thumbnail available via QuickLook prior to necessary decoding in that file format.

                    QuickLookType quickLookType = AppleQuickLookHelper.GetQuickLookType(filePath);

                    // Files of type pages and key are only previewed through their embedded Quick
                    // Look asset: a PDF asset goes to the PDF viewer, a JPEG asset to the image
                    // viewer, and anything else leaves childForm null so the unknown-file view is
                    // used.
                    if (quickLookType.Equals(QuickLookType.Pdf))
                    {
                        MulticoreJitUtils.StartProfile("Pdf");
                        childForm = new PdfiumForm();

                    }
                    else if (quickLookType.Equals(QuickLookType.Jpeg))
                    {
                        // The JPEG preview is written to the temp cache under the file's base name
                        // with the jpg extension, so "Report.pages" yields "Report.jpg". The image
                        // viewer is created only if that write succeeds.
                        string workingCachedFilePath = FileUtils.GetTempCacheFilePath(FileUtils.GetFileNameWithoutExtension(filePath) + '.' + FileType.jpg.Extension);

                        if (AppleQuickLookHelper.WriteQuickLookPreviewFile(QuickLookType.Jpeg, filePath, workingCachedFilePath))
                        {
                            MulticoreJitUtils.StartProfile("Image");
                            childForm = new ImageForm();
                            ((ImageForm)childForm).ParentFormWidth = ClientRectangle.Width;
                            ((ImageForm)childForm).ParentFormHeight = ClientRectangle.Height - ribbon.Height;
                        }
                    }
                    // Without a usable Quick Look asset, fall through to the unknown file view.
                }
                else if (fileType.Category.Equals(FileTypeCategory.Pdf)
                    || fileType.Category.Equals(FileTypeCategory.Presentation)
                    || fileType.Category.Equals(FileTypeCategory.Visio) && !fileType.Equals(FileType.vss) && !fileType.Equals(FileType.vssx)) // VisioStencilsForm handles VSS/VSSX instead of Vector Viewer
                {
                    // && binds tighter than ||, so the vss and vssx exclusion applies only to the
                    // Visio test; PDFs and presentations always take this branch, and stencils go
                    // on to the VisioStencilsForm branch below.
                    MulticoreJitUtils.StartProfile("Pdf");
                    childForm = new PdfiumForm();

                    // Dicom encapsulated PDFs are opened from the temporary path saved by the image viewer
                    if (ninjaHackDicomEncapsulatedPdfPath != null)
                    {
                        ((PdfiumForm)childForm).DicomEncapsulatedPdfPath = ninjaHackDicomEncapsulatedPdfPath ?? "";
                        // The stored DICOM PDF path is handed to the viewer once and then cleared,
                        // so a later ordinary PDF open does not receive it.
                        ninjaHackDicomEncapsulatedPdfPath = null;
                    }
                }
                else if (fileType.Category.Equals(FileTypeCategory.Email))
                {
                    MulticoreJitUtils.StartProfile("Email");
                    childForm = loadEmailForm();
                }
                else if (new List<FileType>() { FileType.diz, FileType.doc, FileType.dot, FileType.docx, FileType.docm, FileType.dotx, FileType.dotm, FileType.epub, FileType.mht, FileType.mhtml, FileType.odt, FileType.ott, FileType.rtf, FileType.txt, FileType.wps }.Contains(fileType))
                {
                    // These word-processing and text types share the rich edit viewer. A null form
                    // means the first-time library load was cancelled; loadRichEdit has already
                    // shown the message and restored the home tab, so this returns without the
                    // unknown-file fallback and without the button refresh and trim at the end.
                    MulticoreJitUtils.StartProfile("Document");
                    childForm = loadRichEdit();
                    if (childForm == null)
                    {
                        return; // Cancelled
                    }
                    // requiresDocking marks viewers that are not shown here after OpenFile returns
                    // OK. They received SetFileOpenCallbacks(this), and FileOpenedCallback is
                    // where such a form gets this form as MDI parent, is shown and is added to
                    // recents.
                    requiresDocking = true;

                }
                else if (fileType.Category.Equals(FileTypeCategory.Spreadsheet))
                {
                    MulticoreJitUtils.StartProfile("Spreadsheet");
                    childForm = loadSpreadsheetForm();
                    requiresDocking = true;

                }
                else if (fileType.Category.Equals(FileTypeCategory.Archive))
                {
                    MulticoreJitUtils.StartProfile("Archive");
                    childForm = new ArchiveForm();
                } 
                else if (fileType.Category.Equals(FileTypeCategory.Audio) || fileType.Category.Equals(FileTypeCategory.Video))
                {
                    MulticoreJitUtils.StartProfile("AV");
                    // The media viewer also gets the callbacks, so if loading fails after OpenFile
                    // returns, FileOpenedCallback can close its tab and add the unknown-file view.
                    childForm = new AVForm2();
                    ((AVForm2)childForm).SetFileOpenCallbacks(this);
                }
                else if (fileType.Category.Equals(FileTypeCategory.MsProject))
                {
                    MulticoreJitUtils.StartProfile("Project");
                    childForm = new MsProjectForm();
                }
                else if (fileType.Category.Equals(FileTypeCategory.Image) || fileType.Category.Equals(FileTypeCategory.CameraRaw))
                {
                    // The image viewer is given the client area minus the ribbon height; with the
                    // designer's 1022 by 767 client area and a 121-high ribbon that is 1022 by
                    // 646.
                    childForm = new ImageForm();

                    ((ImageForm)childForm).ParentFormWidth = ClientRectangle.Width;
                    ((ImageForm)childForm).ParentFormHeight = ClientRectangle.Height - ribbon.Height;
                }
                else if (fileType.Equals(FileType.vss) || fileType.Equals(FileType.vssx))
                {
                    MulticoreJitUtils.StartProfile("Stencils");
                    // Stencil files reach this branch only because the Visio test above excludes
                    // them.
                    childForm = new VisioStencilsForm();
                }
                else if (fileType.Category.Equals(FileTypeCategory.Source))
                {
                    MulticoreJitUtils.StartProfile("Source");
                    childForm = new SourceCodeForm();
                }
                else if (fileType.Category.Equals(FileTypeCategory.Web))
                {
                    MulticoreJitUtils.StartProfile("Web");
                    childForm = new WebForm(this);
                }

                // Stays false when no form was chosen, or when the form returned neither OK nor
                // Cancel outside the DICOM case; the unknown-file view is then added.
                bool hasBeenHandled = false;

                if (childForm != null)
                {
                    // Every viewer, including RegisterToViewForm, is opened through
                    // IFileTypeOpener before it becomes a tab.
                    FileOpenResult result = ((IFileTypeOpener)childForm).OpenFile(filePath, fileType);
                    if (result == FileOpenResult.OK)
                    {
                        hasBeenHandled = true;
                        if (!requiresDocking)
                        {
                            // Only after a successful open does the form become an MDI child,
                            // which the document manager shows as a tab, and only then is the path
                            // added to recents.
                            childForm.MdiParent = this;
                            childForm.Show();
                            RecentDocumentsHelper.AddRecentDocument(filePath);
                            gaHelper.TrackOpenFileEvent(filePath, fileType, Globals.LicenseStateFvp, GAHelper.GAFileOpenResult.Opened);
                        }
                    }
                    else
                    {
                        if (result == FileOpenResult.Cancel)
                        {
                            // A cancelled open shows a message, is tracked as canceled, and
                            // returns before the final button refresh; the home tab is restored if
                            // this left no tabs at all.
                            XtraMessageBox.Show(Resources.strings.FileLoadCancelledMessage, Resources.strings.Cancelled, MessageBoxButtons.OK);

                            gaHelper.TrackOpenFileEvent(filePath, fileType, Globals.LicenseStateFvp, GAHelper.GAFileOpenResult.Canceled);

                            // Case where canceling out of opening form leaves no tab open
                            if (tabbedView1.Documents.ToArray().Length == 0)
                            {
                                loadHomeControl();
                            }
                            MinimizeFootprint();
                            return; // Cancelled
                        }
                        else
                        {
                            // Handle bitmap .dicom data that was pdf encapsulated
                            if (result == FileOpenResult.False && childForm is ImageForm && ((ImageForm)childForm).TempDicomEncapsulatedPdfSaved)
                            {
                                // When the image viewer found a PDF inside DICOM data and saved it
                                // to a temp path, that path is parked in the field and the same
                                // file is opened again as pdf. The PDF branch reads the field and
                                // clears it. Recents and tracking are recorded here for the
                                // original file.
                                ninjaHackDicomEncapsulatedPdfPath = ((ImageForm)childForm).TempDicomPdfSavePath ?? "";
                                OpenFile(filePath, FileType.pdf);
                                RecentDocumentsHelper.AddRecentDocument(filePath);
                                gaHelper.TrackOpenFileEvent(filePath, fileType, Globals.LicenseStateFvp, GAHelper.GAFileOpenResult.Opened);
                                return;
                            }
                        }
                    }
                }

                if (!hasBeenHandled)
                {
                    // Also reached for types no branch handles, such as unknown.
                    MulticoreJitUtils.StartProfile("Unknown");
                    addUnknownFileForm(filePath, fileType);
                }
            }
            catch (Exception ex)
            {
                // An exception from a viewer's constructor or OpenFile ends in an error box; no
                // unknown-file view is added in that case.
                XtraMessageBox.Show(Resources.strings.ErrorOpeningFile + " " + ex.Message, Resources.strings.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Cursor.Current = previousCursor;
            }

            // Runs after every open that did not return early, failed ones included.
            updateUiButtonStates();

            MinimizeFootprint();
        }

        // Avoid method inlining for the 'if statement' to cause RichEditControl lib not to make this swap optimization at the start of the app
        // ... This is a bad slowdown in the 'if' while loading lib even when its an RTF file in the initializeCalculators method
        [MethodImpl(MethodImplOptions.NoInlining)]
        private Form loadRichEdit()
        {
            // The first rich-text open shows a modal loading task. RichEditHasLoaded is set even
            // when the user cancels, so this loader dialog appears at most once per run.
            if (!Globals.RichEditHasLoaded)
            {
                var loadTask = new RichEditLoadTask("", null);
                var loadTaskForm = new LoadTaskForm(loadTask);
                loadTaskForm.SetStrings(Resources.strings.Loading, Resources.strings.TextLoadingProgress);
                Globals.AllowDragAndDrop = false;
                loadTaskForm.ShowDialog(this);
                Globals.AllowDragAndDrop = true;
                Globals.RichEditHasLoaded = true;

                // Cancelling returns null, which OpenFile treats as cancelled without any further
                // message.
                if (loadTaskForm.Cancelled())
                {
                    XtraMessageBox.Show(Resources.strings.FileLoadCancelledMessage, Resources.strings.Cancelled, MessageBoxButtons.OK);

                    // Case where canceling out of opening form leaves no tab open
                    if (tabbedView1.Documents.ToArray().Length == 0)
                    {
                        loadHomeControl();
                    }
                    MinimizeFootprint();

                    return null;
                }
            }

            // Avoid method inlining for the 'if statement' to cause RichEditControl lib not to make this swap optimization starting this form
            Form form = new RichEditForm();

            // RichEditHelper installs its command factory on the new form's control before the
            // form is returned and opened, and the form gets this form's callbacks.
            RichEditHelper.SetNewCommandFactory(((RichEditForm)form).GetRichEditControl(), (RichEditForm)form);
            ((RichEditForm)form).SetFileOpenCallbacks(this);

            return form;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private Form loadSpreadsheetForm()
        {
            // Same pattern as loadRichEdit without the loader dialog: the command factory and
            // callbacks are set before OpenFile, and OpenFile marks this viewer as requiring
            // docking.
            Form form = new SpreadsheetForm();
            SpreadsheetHelper.SetNewCommandFactory(((SpreadsheetForm)form).GetSpreadsheetControl(), (SpreadsheetForm)form);
            ((SpreadsheetForm)form).SetFileOpenCallbacks(this);
            return form;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private Form loadEmailForm()
        {
            // The email viewer receives this form, as the home tab and the web viewer do.
            return new EmailForm(this);
        }

        private void upgradeBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            DoUpgradeFlow();
        }

        /// <summary>
        /// Shows the register dialog modally with drops off. On successful activation the license
        /// becomes Registered and the title and upgrade items are updated; then, if the active tab
        /// is a RegisterToViewForm, its file path is passed to OpenFile, and finally every
        /// RegisterToViewForm tab is closed. Without activation nothing changes.
        /// </summary>
        public void DoUpgradeFlow(bool autoOpenMssPurchaseFlow = false)
        {
            bool fvpLicenseStateActivatedSuccess = false;

            var registerForm = new RegisterForm();

            Globals.AllowDragAndDrop = false;

            registerForm.ShowDialog(this);

            Globals.AllowDragAndDrop = true;

            if (registerForm.ActivationSuccessful)
            {
                Globals.LicenseStateFvp = LicenseState.Registered;
                updateUiForLicenseState(Globals.LicenseStateFvp);
                fvpLicenseStateActivatedSuccess = true;
            }

            if (fvpLicenseStateActivatedSuccess)
            {
                if (tabbedView1.ActiveDocument.Control is RegisterToViewForm)
                {
                    string currentFilePath = ((RegisterToViewForm)tabbedView1.ActiveDocument.Control).GetCurrentFilePath();
                    OpenFile(currentFilePath);
                }
                // Runs after the reopen so the remaining register tabs are closed whether or not
                // the active tab was one of them.
                CloseRegisterToViewForms();
            }
        }

        /// <summary>
        /// Starts another process of the current executable, which appears as a separate window.
        /// </summary>
        private void barButtonItem8_ItemClick(object sender, ItemClickEventArgs e)
        {
            Process.Start(FileUtils.GetCurrentProcessPath());
        }

        /// <summary>
        /// The title is rebuilt from its fixed base text on each call, so suffixes never pile up.
        /// With 3 trial days left it becomes the base plus " [&lt;Trial&gt; 3
        /// &lt;TrialDaysLeft&gt;]", and the singular string is used only when exactly 1 day is
        /// left. Any state other than Registered or Trial, such as Expired, gets the Unregistered
        /// suffix. Both upgrade items are shown for every state except Registered.
        /// </summary>
        private void updateUiForLicenseState(LicenseState licenseState)
        {
            Text = "File Viewer Plus";
            bool displayUpgradeNow = true;
            if (licenseState.Equals(LicenseState.Registered))
            { 
                displayUpgradeNow = false;
            }
            else if (licenseState.Equals(LicenseState.Trial))
            {
                Text += string.Format(" [{0} {1} {2}]", Resources.strings.Trial,  Globals.TrialDaysLeft, Globals.TrialDaysLeft == 1 ? Resources.strings.TrialDayLeft : Resources.strings.TrialDaysLeft);
            }
            else
            {
                Text += string.Format(" [{0}]", Resources.strings.Unregistered);
            }

            if (displayUpgradeNow)
            {
                upgradeBarButtonItem.Visibility = BarItemVisibility.Always;
                helpUpgradeBarButtonItem.Visibility = BarItemVisibility.Always;
            }
            else
            { 
                upgradeBarButtonItem.Visibility = BarItemVisibility.Never;
                helpUpgradeBarButtonItem.Visibility = BarItemVisibility.Never;
            }

        }

        /// <summary>
        /// Close-all needs more than one tab: home plus one file gives 2 and enables it, home alone
        /// gives 1 and disables it. Close and export are disabled with no active tab or with the
        /// home tab active; export is also disabled for the batch form, which is matched by its
        /// type name string.
        /// </summary>
        private void updateUiButtonStates()
        {
            if (tabbedView1.ActiveDocument != null && tabbedView1.ActiveDocument.Control is HomeControl && tabbedView1.Documents.Count == 1)
            {
                closeAllDocumentsItem.Enabled = false;
            }
            else
            {
                closeAllDocumentsItem.Enabled = tabbedView1.Documents.Count > 1;
            }
            closeBarButton.Enabled = tabbedView1.ActiveDocument != null && !(tabbedView1.ActiveDocument.Control is HomeControl);

            exportFileInfoButton.Enabled = tabbedView1.ActiveDocument != null && 
                (
                    !(tabbedView1.ActiveDocument.Control is HomeControl) && 
                    !tabbedView1.ActiveDocument.Control.GetType().Name.Equals("BatchOptionsForm")
                );

        }

        /// <summary>
        /// Null activations are ignored. For the home tab all five Home buttons become visible but
        /// disabled; for any other tab they are enabled and then save, save-as and print are
        /// hidden, leaving file info and inspect. The batch form hides those two as well, so no
        /// Home button shows for it.
        /// </summary>
        private void documentManager1_DocumentActivate(object sender, DocumentEventArgs e)
        {
            if (e.Document == null)
            {
                return;
            }
            
            updateUiButtonStates();

            if (e.Document.Control is HomeControl)
            {
                resetHomeTab(false);
            }
            else
            {
                resetHomeTab(true);

                homeTabSaveButton.Visibility = BarItemVisibility.Never;
                homeTabSaveAsButton.Visibility = BarItemVisibility.Never;
                homeTabPrintButton.Visibility = BarItemVisibility.Never;
            }

            if (e.Document.Control.GetType().Name.Equals("BatchOptionsForm"))
            {
                homeTabFileInfoButton.Visibility = BarItemVisibility.Never;
                homeTabInspectButton.Visibility = BarItemVisibility.Never;
            }

            // The grow value is written into the tab skin of the default look and feel, so it
            // applies to every tab header, not only the activated one: 2 while an image or PDF
            // viewer is active, 3 otherwise.
            int growHeaderHeightBy = 3;
            if (e.Document.Control is ImageForm || e.Document.Control is PdfForm || e.Document.Control is PdfiumForm)
            {
                // Do not change these for now
                growHeaderHeightBy = 2;
            }
            DevExpress.Skins.TabSkins.GetSkin(DevExpress.LookAndFeel.UserLookAndFeel.Default).Properties["SelectedHeaderDownGrow"] = growHeaderHeightBy;
        }

        private void documentManager1_ViewChanging(object sender, ViewEventArgs args)
        {
        }

        private void barButtonItem2_ItemClick(object sender, ItemClickEventArgs e)
        {
            // The application menu is closed before the modal open dialog appears.
            applicationMenu1.Manager.CloseMenus();
            DoOpenFile();
        }

        /// <summary>
        /// Makes all five Home buttons visible with one enabled state; callers hide some of them
        /// afterwards.
        /// </summary>
        private void resetHomeTab(bool buttonsEnabled)
        {
            BarButtonItem[] btns = { homeTabSaveAsButton, homeTabSaveButton, homeTabPrintButton, homeTabFileInfoButton, homeTabInspectButton };
            foreach (var btn in btns)
            {
                btn.Visibility = BarItemVisibility.Always;
                btn.Enabled = buttonsEnabled;
            }
        }

        /// <summary>
        /// Walks a snapshot backwards, because closing a form removes its document from the live
        /// collection.
        /// </summary>
        public void CloseRegisterToViewForms()
        {
            var docs = tabbedView1.Documents.ToArray();
            for (int i = docs.Length - 1; i >= 0; i--)
            {
                var doc = docs[i];
                if (doc.Control is RegisterToViewForm)
                {
                    ((RegisterToViewForm)doc.Control).Close();
                }
            }
        }

        /// <summary>
        /// doClosing returns true to cancel the exit. Placement is stored unscaled through
        /// GetNonScaledDpiValue, so setWindowPosition can scale it for the DPI of the next start;
        /// maximized and ribbon state are stored as flags.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            e.Cancel = doClosing();

            if (e.Cancel)
            {
                return;
            }
            // Save position exiting the app
            // It must be a closing event, otherwise if the app crashes, the next time it launches the app will be in the old position or default position

            Globals.LocalSettings.WindowX = DpiUtils.GetNonScaledDpiValue(Location.X);
            Globals.LocalSettings.WindowY = DpiUtils.GetNonScaledDpiValue(Location.Y);
            Globals.LocalSettings.WindowWidth = DpiUtils.GetNonScaledDpiValue(this.Size.Width);
            Globals.LocalSettings.WindowHeight = DpiUtils.GetNonScaledDpiValue(this.Size.Height);
            Globals.LocalSettings.WindowMaximized = (WindowState == FormWindowState.Maximized);
            Globals.LocalSettings.RibbonMinimized = (ribbon.Minimized);

            SettingsHelper.SaveLocalSettings(Globals.LocalSettings);

            // Helper method, ok to ignore this  methods' return value
            RecentDocumentsHelper.SaveRecentDocuments(); 
        }

        /// <summary>
        /// Returns true to cancel. With no active tab nothing is closed. The active file tab closes
        /// first, and a refusal stops here. Then every remaining file tab is visited from last to
        /// first: modified ones are activated before closing and a refusal stops the loop, while
        /// unmodified ones are closed with the result ignored. Tabs that are not file viewers, such
        /// as home, stay open.
        /// </summary>
        private bool doClosing()
        {
            if (tabbedView1.ActiveDocument == null)
            {
                return false;
            }
            if (tabbedView1.ActiveDocument.Control is IFileTypeOpener)
            {
                if (!tabbedView1.Controller.Close(tabbedView1.ActiveDocument))
                {
                    return true;
                }
            }

            var docs = tabbedView1.Documents.ToArray();
            for (int i = docs.Length - 1; i >= 0; i--)
            {
                var doc = docs[i];
                if (doc.Control is IFileTypeOpener)
                {
                    if (((IFileTypeOpener)doc.Control).IsModified())
                    {
                        tabbedView1.ActivateDocument(doc.Control);
                        if (!tabbedView1.Controller.Close(doc))
                        {
                            return true;
                        }
                    }
                    else
                    {
                        tabbedView1.Controller.Close(doc);
                    }
                }
            }

            return false;
        }

        private void closeBarButton_ItemClick(object sender, ItemClickEventArgs e)
        {
            // The close goes through HandleDocumentClosing, so on the home tab it is cancelled and
            // the item has no effect.
            applicationMenu1.Manager.CloseMenus();
            // result is ignored by design
            tabbedView1.Controller.Close(tabbedView1.ActiveDocument);
        }

        private void ribbon_ShowCustomizationMenu(object sender, RibbonCustomizationMenuEventArgs e)
        {
        }

        /// <summary>
        /// EmptyWorkingSet asks Windows to trim the process working set. A missing psapi.dll is
        /// ignored and the return value is discarded. Called after opens, closes, batch and
        /// startup.
        /// </summary>
        private static void MinimizeFootprint()
        {
            try { EmptyWorkingSet(System.Diagnostics.Process.GetCurrentProcess().Handle); } catch (DllNotFoundException) { }
        }

        /// <summary>
        /// Only file drops get the Copy effect; other data keeps None, so the form refuses the
        /// drop.
        /// </summary>
        private void MainForm_DragEnter(object sender, DragEventArgs e)
        {
            // Check that the data being dragged can be displayed
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
                e.Effect = DragDropEffects.Copy;
        }

        /// <summary>
        /// Only the first dropped path is opened; drops arriving while a modal dialog has switched
        /// the flag off are ignored.
        /// </summary>
        private void MainForm_DragDrop(object sender, DragEventArgs e)
        {
            // Get the first dropped element on its array
            // Path to the dropped file
            string[] files = (string[])e.Data.GetData(DataFormats.FileDrop); // Confirmed in .NET that FileDrop => CF_HDROP

            if (Globals.AllowDragAndDrop)
            {
                OpenFile(files[0]);
            }
        }

        /// <summary>
        /// Runs once after the form first appears: license prompts, title update and settings save
        /// first, then the command-line file, then the optional update check, and a final trim.
        /// </summary>
        private void MainForm_Shown(object sender, EventArgs e)
        {
            bool displayExpiredMessageBox = false;

            // The welcome form appears only for a trial with exactly 14 days left that has never
            // shown it. The flag is saved before the dialog opens, so it is recorded even if the
            // app ends during the dialog. Choosing register runs the upgrade flow.
            if (Globals.LicenseStateFvp.Equals(LicenseState.Trial) && Globals.TrialDaysLeft == 14 && !Globals.LocalSettings.HasShownWelcomeScreen)
            {
                var welcomeForm = new WelcomeForm();

                Globals.LocalSettings.HasShownWelcomeScreen = true;
                SettingsHelper.SaveLocalSettings(Globals.LocalSettings);

                Globals.AllowDragAndDrop = false;
                welcomeForm.ShowDialog(this);
                Globals.AllowDragAndDrop = true;

                if (welcomeForm.WelcomeOptionChosen.Equals(WelcomeForm.WelcomeOption.Register))
                {
                    DoUpgradeFlow();
                }
            }
            else if (Globals.LicenseStateFvp.Equals(LicenseState.Expired) && !Globals.LocalSettings.HasShownExpiredMessage)
            {
                // The expired notice is deferred until the title is updated and the settings
                // saved; it is then shown once and followed by the upgrade flow.
                displayExpiredMessageBox = true;
            }

            // Set on every start and saved just below, so a start that skipped the welcome form
            // also marks it as shown.
            Globals.LocalSettings.HasShownWelcomeScreen = true;
            updateUiForLicenseState(Globals.LicenseStateFvp);

            // Set and saved on every start, whatever the license state.
            Globals.LocalSettings.InitialLicenseSet = true;
            SettingsHelper.SaveLocalSettings(Globals.LocalSettings);

            if (displayExpiredMessageBox)
            {
                Globals.LocalSettings.HasShownExpiredMessage = true;
                SettingsHelper.SaveLocalSettings(Globals.LocalSettings);

                DevExpress.XtraEditors.XtraMessageBox.Show(Resources.strings.RegTrialExpiredMessage, Resources.strings.RegTrialExpiredTitle, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                DoUpgradeFlow();
            }

            string[] args = Environment.GetCommandLineArgs();
            if (args.Length > 1)
            {
                // An existing file argument opens normally; a missing one shows an error and falls
                // back to the home tab, which MainForm_Load skipped because an argument was
                // present.
                if (FileUtils.FileExists(args[1]))
                {
                    OpenFile(args[1]);
                }
                else
                {
                    DevExpress.XtraEditors.XtraMessageBox.Show(Resources.strings.ErrorFileDoesNotExist2 + ": " + args[1], Resources.strings.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    loadHomeControl();
                }
            }

            if (Globals.LocalSettings.AutoCheckUpdates)
            {
                // UpdateHelper receives this form, and UpdateCheckComplete receives the result of
                // the check.
                UpdateHelper uh = new UpdateHelper(this);
                uh.CheckForUpdate();
            }
            MinimizeFootprint();
        }

        private void barButtonItem12_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Changes are applied only when the dialog returns OK. Old values are captured before
            // the global settings are overwritten, so changes that need a restart can be detected;
            // the global settings are saved before the user is asked.
            PreferencesForm pf = new PreferencesForm();
            if (pf.ShowDialog(this) == DialogResult.OK)
            {
                bool singleWindowMode = Globals.GlobalSettings.SingleWindowMode;
                int skinPref = Globals.GlobalSettings.Skin;

                Globals.GlobalSettings.SingleWindowMode = pf.IsSingleWindowModeChecked();
                Globals.GlobalSettings.Language = pf.GetLangCode();
                Globals.GlobalSettings.Skin = pf.GetSkinCode();

                // The user chose a language
                if (pf.UserChangedLanguage())
                {
                    Globals.GlobalSettings.AutoDetectLanguage = false;
                }

                SettingsHelper.SaveGlobalSettings(Globals.GlobalSettings);

                // Check for any changes to settings that require a restart to take effect
                var settingNames = new List<string>();

                // Single-window mode counts only when it is switched on from off and the app was
                // not already opened as a single instance; switching it off never asks for a
                // restart.
                if (!singleWindowMode && pf.IsSingleWindowModeChecked() && !Globals.FVP_OPENED_AS_SINGLE_INSTANCE)
                {
                    settingNames.Add(Resources.strings.PrefsSingleWindowMode);
                }
                // A language change also turns off automatic language detection and is listed for
                // restart.
                if (pf.UserChangedLanguage())
                {
                    settingNames.Add(Resources.strings.PrefsUILanguage);
                }
                if (skinPref != Globals.GlobalSettings.Skin)
                {
                    settingNames.Add(Resources.strings.PrefsUITheme);
                }

                bool doRestart = false;
                if (settingNames.Count > 0)
                {
                    // The message is the restart notice, a blank line, one "- name" line per
                    // changed setting, another blank line, then the question.
                    var message = Resources.strings.PrefsChangedRestartRequired + "\n\n";

                    foreach (var setting in settingNames)
                    {
                        message += "- " + setting + "\n";
                    }
                    message += "\n";

                    message += Resources.strings.PrefsChangedRestartQuestion;
                    if (XtraMessageBox.Show(this, message, Resources.strings.SoftwareRestartRequired, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                    {
                        doRestart = true;
                    }
                }

                // Info panel and update-check options are saved whatever the restart answer is.
                Globals.LocalSettings.ShowFileInfoPanel = !pf.IsHideInfoPanelChecked();
                Globals.LocalSettings.AutoCheckUpdates = pf.IsCheckForUpdatesChecked();

                SettingsHelper.SaveLocalSettings(Globals.LocalSettings);
                if (doRestart)
                {
                    // Restart the app
                    // Cannot apply skins at runtime, so users must restart the app

                    if (anyModifiedDocuments())
                    {
                        // With unsaved changes the restart is refused; the new global settings are
                        // already saved and apply on the next start.
                        XtraMessageBox.Show(this, Resources.strings.PrefsChangedRestartCant, Resources.strings.UnsavedChangesTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);

                        // Do not exit
                        return;
                    }
                    else
                    {
                        // Close goes through MainForm_FormClosing, which saves placement and
                        // recents, before Restart starts a new instance.
                        Close();
                        Application.Restart();
                    }
                }
            }
        }

        private void barButtonItem13_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Exit uses the normal FormClosing path, so file viewers can still refuse to close.
            Close();
        }

        public void DoConvertFile()
        {
        }

        /// <summary>
        /// A null or empty path opens the batch form without presets. OpenFile(null, null) prepares
        /// it, and it is shown as an MDI child; nothing is added to recents or tracked.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void DoConvertMultipleFiles(string presetsFilePath)
        {
            BatchOptionsForm childForm;
            if (!string.IsNullOrEmpty(presetsFilePath))
            {
                childForm = new BatchOptionsForm(presetsFilePath);
            }
            else
            {
                childForm = new BatchOptionsForm();
            }
            childForm.OpenFile(null, null);
            childForm.MdiParent = this;
            childForm.Show();

            // Pre-emptively clean up with a little bit of buffer room
            // Other threads will start loading content while this rips through reducing their initial memory state
            MinimizeFootprint();
        }

        /// <summary>
        /// Implemented for asynchronous file open forms (e.g. media)
        /// </summary>
        /// <param name="form"></param>
        /// <param name="filePath"></param>
        /// <param name="fileType"></param>
        /// <param name="error"></param>
        public void FileOpenedCallback(Form form, string filePath, FileType fileType, bool error)
        {
            // For a media viewer that fails after OpenFile, its tab is looked up by form and
            // closed, and any exception there is swallowed; every failure then gets the
            // unknown-file view. Success makes the form an MDI child, shows it, adds recents and
            // tracks the open. Buttons are refreshed in both cases.
            if (error)
            {
                if (form is AVForm2)
                {
                    // Close the failed load empty media window
                    try
                    {
                        BaseDocument doc;
                        if (tabbedView1.Documents.TryGetValue(form, out doc))
                        {
                            tabbedView1.Controller.Close(doc);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }

                MulticoreJitUtils.StartProfile("Unknown2");
                addUnknownFileForm(filePath, fileType);
            }
            else
            {
                form.MdiParent = this;
                form.Show();
                RecentDocumentsHelper.AddRecentDocument(filePath);
                gaHelper.TrackOpenFileEvent(filePath, fileType, Globals.LicenseStateFvp, GAHelper.GAFileOpenResult.Opened);
            }
            updateUiButtonStates();
        }

        /// <summary>
        /// The open is tracked as not opened before the view is built. Any exception while creating
        /// or showing the unknown-file view is swallowed, leaving no tab and no recents entry.
        /// </summary>
        private void addUnknownFileForm(string filePath, FileType fileType)
        {
            // Even if its an unknown/unsupported type, at least count it as having been sent through the app
            gaHelper.TrackOpenFileEvent(filePath, fileType, Globals.LicenseStateFvp, GAHelper.GAFileOpenResult.NotOpened);

            try
            {
                UnknownFileForm childForm = new UnknownFileForm();
                childForm.OpenFile(filePath, fileType);
                childForm.MdiParent = this;
                childForm.Show();
                RecentDocumentsHelper.AddRecentDocument(filePath);

                // Pre-emptively clean up with a little bit of buffer room
                // Other threads will start loading content while this rips through reducing their initial memory state
                MinimizeFootprint();

            }
            catch (Exception)
            {
                // Fall through, ignore this file
            }
        }

        /// <summary>
        /// Toggles the info panel of the active file viewer; other tabs ignore the click.
        /// </summary>
        private void homeTabFileInfoButton_ItemClick(object sender, ItemClickEventArgs e)
        {
            if (tabbedView1.ActiveDocument.Control is IFileTypeOpener)
            {
                ((IFileTypeOpener)tabbedView1.ActiveDocument.Control).ToggleFileInfoView();
            }
        }

        private void homeTabHexButton_ItemClick(object sender, ItemClickEventArgs e)
        {
            // The active viewer's path becomes the inspector's starting file; the button is
            // enabled only on tabs other than home.
            string filePath = ((IFileTypeOpener)tabbedView1.ActiveDocument.Control).GetCurrentFilePath();
            ShowInspector(filePath);
        }

        /// <summary>
        /// The inspector runs modally with drops switched off until it closes.
        /// </summary>
        public void ShowInspector(string filePath)
        {
            // Show inspector with current loaded file as the starting point
            InspectForm inspector = new InspectForm(filePath);

            Globals.AllowDragAndDrop = false;
            inspector.ShowDialog(this);
            Globals.AllowDragAndDrop = true;
        }

        /// <summary>
        /// Reads DPI from a graphics context of this form and stores it only when the horizontal
        /// and vertical values match; otherwise Globals.Dpi keeps its previous value. The graphics
        /// object is disposed in finally even if reading throws.
        /// </summary>
        private void setGlobalDpi()
        {
            Graphics graphics = CreateGraphics();
            try
            {
                if (graphics.DpiX == graphics.DpiY)
                {
                    Globals.Dpi = graphics.DpiX;
                }
            }
            finally
            {
                graphics.Dispose();
            }
        }

        // IHomeOperations
        public void DoOpenFile(string filePath)
        {
            // Home-tab open by path; the type is detected first.
            OpenFile(filePath);
        }

        // IHomeOperations
        public void DoOpenFile(string filePath, FileType fileType)
        {
            // Home-tab open with a known type, which skips detection and the extension fallback.
            OpenFile(filePath, fileType);
        }

        /// <summary>
        /// Close-all uses the same order as exiting: the active file tab first, then the rest from
        /// last to first, stopping at the first refusal; the home tab stays.
        /// </summary>
        private void closeAllDocumentsItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Ignore return value from doClosing, this is a binary question...start closing files from the beginning to the end
            doClosing();
        }

        // IHomeOperations
        public void ToggleFullScreen()
        {
            // Full screen means maximized with the ribbon and tab headers hidden. Leaving it
            // always returns to the normal window state, even if the window was maximized before.
            if (IsMdiChildFullScreen())
            {
                WindowState = FormWindowState.Normal;
                tabbedView1.DocumentGroupProperties.ShowTabHeader = true;
                ribbon.Visible = true;
            }
            else
            {
                WindowState = FormWindowState.Maximized;
                tabbedView1.DocumentGroupProperties.ShowTabHeader = false;
                ribbon.Visible = false;
            }
        }

        // IHomeOperations
        public bool IsMdiChildFullScreen()
        {
            // A visible ribbon never counts as full screen; otherwise the window state decides.
            return ribbon.Visible ? false : WindowState == FormWindowState.Maximized;
        }

        private void helpSupportedTypesBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Shown modally with drops switched off.
            FileTypesForm aboutForm = new FileTypesForm();
            Globals.AllowDragAndDrop = false;
            aboutForm.ShowDialog(this);
            Globals.AllowDragAndDrop = true;
        }

        private void helpAboutBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Shown modally; drops are not switched off for this dialog.
            AboutForm aboutForm = new AboutForm();
            aboutForm.ShowDialog(this);
        }

        private void updateButton_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Reopens the details of the last check; with no stored result showUpdateDetails
            // returns at once.
            showUpdateDetails(updateData);
        }

        /// <summary>
        /// The Update button appears when the reported version is newer than the running app.
        /// Otherwise, when a major version exists and reminders are on, the upgrade form shows at
        /// most every 5 days: a last reminder 6 days ago gives 6 &gt;= 5 and shows it, 4 days ago
        /// does not. The reminder time is saved before the dialog and again after it.
        /// </summary>
        public void UpdateCheckComplete(UpdateData updateData)
        {
            this.updateData = updateData;

            // Verify a valid response
            if (updateData == null)
                return;

            // Show the major version upgrade menu item if we are supplied a new_help_menu
            if (updateData.new_version && !string.IsNullOrEmpty(updateData.new_help_menu))
            {
                // The Help menu item takes its caption from the update data and becomes visible;
                // it stays hidden until such data arrives.
                helpUpgradeMajorVersion.Caption = updateData.new_help_menu;
                helpUpgradeMajorVersion.Visibility = BarItemVisibility.Always;
            }

            // Determine if there's a new available update
            if (UpdateHelper.IsVersionNewer(updateData.version, AppUtils.GetAppVersion()))
            {
                updateButton.Visibility = BarItemVisibility.Always;
            }
            // Otherwise, display an interval reminder about a major update if we haven't already been notified
            else if (updateData.new_version && Globals.LocalSettings.ShowMajorVersionUpgrade)
            {
                int majorVersionUpgradeReminderDays = 5;
                var lastReminder = UpdateHelper.ConvertFromUnixTimestamp(Globals.LocalSettings.MajorVersionLastReminder);
                var nowTimestamp = DateTime.UtcNow;
                TimeSpan difference = nowTimestamp - lastReminder;

                if (difference.TotalDays >= majorVersionUpgradeReminderDays)
                {
                    Globals.LocalSettings.MajorVersionLastReminder = UpdateHelper.ConvertToUnixTimestamp(nowTimestamp);
                    SettingsHelper.SaveLocalSettings(Globals.LocalSettings);

                    UpgradeForm upgradeForm = new UpgradeForm(updateData, false);
                    upgradeForm.ShowDialog(this);

                    // DontShow and Upgrade both switch the reminders off; any other choice stamps
                    // the current time, which restarts the 5-day wait.
                    if (upgradeForm.SelectedOption == UpgradeForm.UserOption.DontShow)
                    {
                        Globals.LocalSettings.ShowMajorVersionUpgrade = false;
                    }
                    else if (upgradeForm.SelectedOption == UpgradeForm.UserOption.Upgrade)
                    {
                        UrlHelper.OpenUrl(UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=" + updateData.new_action_link));

                        // Don't show the upgrade screen again until the next major version comes out
                        Globals.LocalSettings.ShowMajorVersionUpgrade = false;
                    }
                    else
                    {
                        // Otherwise record the time of this reminder
                        Globals.LocalSettings.MajorVersionLastReminder = UpdateHelper.ConvertToUnixTimestamp(DateTime.UtcNow);
                    }

                    SettingsHelper.SaveLocalSettings(Globals.LocalSettings);
                }
            }
        }

        private void helpCheckForUpdatesBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Runs the check as a modal load task with its own cancel message; drops are off
            // meanwhile, and a cancel ends the method silently.
            CheckForUpdateTask cfu = new CheckForUpdateTask("", null);

            var loadTaskForm = new LoadTaskForm(cfu);
            loadTaskForm.SetStrings(Resources.strings.CheckForUpdatesTitle, Resources.strings.CheckingForUpdates);
            loadTaskForm.SetCancelMessage(Resources.strings.CheckingForUpdatesCancel);
            Globals.AllowDragAndDrop = false;
            loadTaskForm.ShowDialog(this);
            Globals.AllowDragAndDrop = true;

            if (loadTaskForm.Cancelled())
            {
                return;
            }

            if (cfu.ConnectionError)
            {
                XtraMessageBox.Show(Resources.strings.CheckForUpdatesConnectionError, Resources.strings.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // UpdateCheckComplete stores the result in the updateData field, which the checks
            // below read; it may also show the major-version reminder before these dialogs.
            UpdateCheckComplete(cfu.UpdateData);
            // A newer version opens the update details; otherwise a new major version opens the
            // upgrade form; otherwise the up-to-date message appears.
            if (cfu.UpdateData != null && UpdateHelper.IsVersionNewer(updateData.version, AppUtils.GetAppVersion()))
            {
                showUpdateDetails(updateData);
            }
            else if (cfu.UpdateData != null && updateData.new_version)
            {
                UpgradeForm upgradeForm = new UpgradeForm(updateData, true);
                upgradeForm.ShowDialog(this);
            }
            else
            {
                XtraMessageBox.Show(Resources.strings.CheckForUpdatesUpToDate, Resources.strings.CheckForUpdatesTitle);
            }
        }

        /// <summary>
        /// Yes on the details opens the download form, and Yes there continues. An expired license
        /// opens the download page instead; unsaved documents stop with a message. Otherwise the
        /// updater is staged, started with the installer location, and the app closes.
        /// </summary>
        private void showUpdateDetails(UpdateData ud)
        {
            if (ud == null)
            {
                return;
            }
            UpdateDetailsForm udForm = new UpdateDetailsForm(ud);
            DialogResult dr = udForm.ShowDialog(this);
            if (dr == DialogResult.Yes)
            {
                // user wants to download and install update
                // show a download progress form
                DownloadUpdateForm duf = new DownloadUpdateForm(updateData);
                DialogResult dlr = duf.ShowDialog(this);
                if (dlr == DialogResult.Yes)
                {
                    // download worked, close this app and run the installer
                    if (LicenseState.Expired.Equals(Globals.LicenseStateFvp))
                    {
                        UrlHelper.OpenUrl(UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=update"));
                        return;
                    }

                    if (anyModifiedDocuments())
                    {
                        XtraMessageBox.Show(Resources.strings.UpdateUnsavedChangesDetected, Resources.strings.UnsavedChangesTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        
                        // Do not close app
                        return;
                    }

                    //
                    // Prepare updater in a private directory to stage it
                    //
                    string localDir = FileUtils.GetLocalAppDataFolder() + @"\File Viewer Plus 3";
                    // The updater copy lives in a fixed folder under local app data, created when
                    // missing; any old copy is deleted first, so each update runs a fresh copy
                    // taken from the lib folder beside the executable.
                    if (!FileUtils.DirectoryExists(localDir))
                    {
                        FileUtils.CreateDirectory(localDir);
                    }
                    string fvUpdaterPath = localDir + @"\fvupdate.exe";
                    if (FileUtils.FileExists(fvUpdaterPath))
                    {
                        FileUtils.DeleteFile(fvUpdaterPath);
                    }

                    // Copy the updater to that private directory
                    if (!FileUtils.CopyFile(FileUtils.GetCurrentProcessDirectoryWithTrailingBackslash() + "lib\\fvupdate.exe", fvUpdaterPath))
                    {
                        // A failed copy shows a dialog with a link to the download page and keeps
                        // the app open.
                        new OkHelpDialog(Resources.strings.UpdateErrorTitle, Resources.strings.UpdateErrorGeneral, Resources.strings.UpdateErrorGoToDownloadPageLink, UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=update"), false, false).ShowDialog(this);
                        return;
                    }

                    // Build the argument to pass to the separate process
                    string updaterArg = "/update \"" + DownloadUpdateForm.getInstallerFinalLocation(updateData) + "\"";

                    // Run the updater from it's private directory
                    try
                    {
                        // The updater receives /update followed by the quoted installer location,
                        // as in /update "<installer path>". The app closes only after the process
                        // starts; a start failure shows the help dialog with the error text and
                        // keeps the app open.
                        Process.Start(fvUpdaterPath, updaterArg);
                        Close();
                    }
                    catch (Exception ex)
                    {
                        new OkHelpDialog(Resources.strings.UpdateErrorTitle, Resources.strings.UpdateErrorGeneral + "\n\n" + Resources.strings.Error + ": " + ex.Message, Resources.strings.UpdateErrorGoToDownloadPageLink, UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=update"), false, false).ShowDialog(this);
                    }
                }
            }
        }

        /// <summary>
        /// Scans a snapshot backwards and returns true at the first file viewer that reports
        /// changes; other tabs never count.
        /// </summary>
        private bool anyModifiedDocuments()
        {
            var docs = tabbedView1.Documents.ToArray();
            for (int i = docs.Length - 1; i >= 0; i--)
            {
                var doc = docs[i];
                if (doc.Control is IFileTypeOpener && ((IFileTypeOpener)doc.Control).IsModified())
                {
                    return true;
                }
            }
            return false;
        }

        private void helpUserManualBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            // An error box appears when OpenUrl reports that the page could not be opened.
            if (!UrlHelper.OpenUrl(UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=manual")))
            {
                XtraMessageBox.Show(Resources.strings.ErrorOpeningPageUrl, Resources.strings.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Beeps unless the active tab is a file viewer other than the batch form and returns
        /// non-null file info; only in that case is the menu closed and the save started.
        /// </summary>
        private void exportFileInfoButton_ItemClick(object sender, ItemClickEventArgs e)
        {
            bool hasBeepFired = true;

            if (tabbedView1.ActiveDocument.Control is IFileTypeOpener && !tabbedView1.ActiveDocument.Control.GetType().Name.Equals("BatchOptionsForm"))
            {
                fvp3.Data.FileInfo fileInfo = ((IFileTypeOpener)tabbedView1.ActiveDocument.Control).GetFileInfo();
                if (fileInfo != null)
                {
                    hasBeepFired = false;
                    applicationMenu1.Manager.CloseMenus();

                    FileInfoHelper.DoSaveFileInfo(fileInfo);
                }
            }
            if (hasBeepFired)
            {
                System.Media.SystemSounds.Beep.Play();
            }
        }

        private void helpUpgradeBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            DoUpgradeFlow();
        }

        public void DoShowHelpMeDecide()
        {
            // Shown modally; drops are not switched off for this dialog.
            HelpMeDecideForm hmdForm = new HelpMeDecideForm();
            hmdForm.ShowDialog(this);
        }

        private void convertFilesBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Do not send preset file settings
            DoConvertMultipleFiles(null);
        }

        private void helpUpgradeMajorVersion_ItemClick(object sender, ItemClickEventArgs e)
        {
            // The item becomes visible only after UpdateCheckComplete stored data with a help
            // caption; the null check covers a later check that returned nothing.
            if (updateData != null)
            {
                UpgradeForm upgradeForm2 = new UpgradeForm(updateData, true);
                upgradeForm2.ShowDialog(this);

                if (upgradeForm2.SelectedOption == UpgradeForm.UserOption.Upgrade)
                {
                    if (!UrlHelper.OpenUrl(UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=" + updateData.new_action_link)))
                    {
                        XtraMessageBox.Show(Resources.strings.ErrorOpeningPageUrl, Resources.strings.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the recent-documents pane from scratch. Handlers are removed before
        /// Controls.Clear, which detaches the old controls without disposing them.
        /// </summary>
        private void refreshRecentDocuments()
        {
            foreach (Control ctrl in recentDocumentsXtraScrollableControl.Controls)
            {
                if (ctrl is AppMenuFileLabel)
                {
                    ((AppMenuFileLabel)ctrl).LabelClick -= new EventHandler(rdLabel_LabelClick);
                }
                else if (ctrl is DevExpress.XtraEditors.HyperlinkLabelControl)
                {
                    ((DevExpress.XtraEditors.HyperlinkLabelControl)ctrl).Click -= new EventHandler(clearRecentDocumentsClick);
                }
            }

            recentDocumentsXtraScrollableControl.Controls.Clear();

            LabelControl headerLabel = new LabelControl();
            headerLabel.AutoSizeMode = LabelAutoSizeMode.Vertical;
            headerLabel.Dock = DockStyle.Top;
            headerLabel.Width = recentDocumentsXtraScrollableControl.Width;
            headerLabel.Font = new Font(headerLabel.Font, FontStyle.Bold);
            // Header color follows the skin setting: 1 (dark) uses Grey5, 0 (blue) uses Grey4, and
            // other values keep the default color.
            if (Globals.GlobalSettings.Skin == 1)
            {
                headerLabel.Appearance.ForeColor = Globals.Grey5;
            }
            else if (Globals.GlobalSettings.Skin == 0)
            {
                headerLabel.Appearance.ForeColor = Globals.Grey4;
            }
            headerLabel.Padding = new Padding(DpiUtils.GetScaledDpiValue(10), DpiUtils.GetScaledDpiValue(3), 0, DpiUtils.GetScaledDpiValue(2));
            headerLabel.Text = Resources.strings.RecentDocumentsTitle;
            headerLabel.Height = DpiUtils.GetScaledDpiValue(21);
            headerLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center;

            SeparatorControl separator = new SeparatorControl();
            if (Globals.GlobalSettings.Skin == 1)
            {
                separator.LineColor = Color.FromArgb(100, 100, 100);
            }
            else if (Globals.GlobalSettings.Skin == 0)
            {
                separator.LineColor = Color.FromArgb(224, 224, 224);
            }
            separator.Dock = DockStyle.Top;
            separator.Padding = new Padding(0, 0, 0, DpiUtils.GetScaledDpiValue(6));
            separator.Height = DpiUtils.GetScaledDpiValue(9);

            // Controls docked to the top that are added later sit higher, so the final order from
            // top to bottom is header, separator, recents in list order, and the clear link at the
            // bottom; the loop runs backwards so index 0 ends up first.
            List<string> orderedRds = RecentDocumentsHelper.GetRecentDocuments();

            if (orderedRds.Count == 0)
            {
                // An empty list gets a narrow 240 pane with a single "none" label; a non-empty one
                // gets 320.
                applicationMenu1.RightPaneWidth = DpiUtils.GetScaledDpiValue(240);

                LabelControl none = new LabelControl();
                none.Dock = DockStyle.Top;
                none.Text = Resources.strings.RecentDocumentsNone;
                none.Padding = new Padding(DpiUtils.GetScaledDpiValue(10), DpiUtils.GetScaledDpiValue(3), 0, DpiUtils.GetScaledDpiValue(2));
                if (Globals.GlobalSettings.Skin == 1)
                {
                    none.Appearance.ForeColor = Globals.Grey4;
                }
                else if (Globals.GlobalSettings.Skin == 0)
                {
                    none.Appearance.ForeColor = Globals.Grey4;
                }

                recentDocumentsXtraScrollableControl.Controls.Add(none);
            }
            else
            {
                applicationMenu1.RightPaneWidth = DpiUtils.GetScaledDpiValue(320);

                DevExpress.XtraEditors.HyperlinkLabelControl clearLabel = new DevExpress.XtraEditors.HyperlinkLabelControl();
                clearLabel.Text = Resources.strings.RecentDocumentsClear;
                clearLabel.ToolTip = Resources.strings.RecentDocumentsClearDescription;
                clearLabel.Dock = DockStyle.Top;
                clearLabel.Padding = new Padding(DpiUtils.GetScaledDpiValue(10), DpiUtils.GetScaledDpiValue(5), DpiUtils.GetScaledDpiValue(8), DpiUtils.GetScaledDpiValue(5));
                clearLabel.Click += new EventHandler(clearRecentDocumentsClick);

                recentDocumentsXtraScrollableControl.Controls.Add(clearLabel);

                // The spacer image is loaded once and shared by all labels; it is shown at 1x1 so it never affects the label height.
                SvgImage recentsSpacer = null;
                try
                {
                    // A failed spacer load leaves null, and the labels are then built without a
                    // glyph.
                    recentsSpacer = SvgImage.FromStream(Assembly.GetExecutingAssembly().GetManifestResourceStream("fvp3.Resources.spacer.svg"));
                }
                catch (Exception)
                {
                    // Fall through
                }

                for (int i = orderedRds.Count - 1; i >= 0; i--)
                {
                    // Each label is numbered i + 1, so the first list entry gets number 1.
                    AppMenuFileLabel fl = getLabel(orderedRds[i], i + 1, recentsSpacer);
                    recentDocumentsXtraScrollableControl.Controls.Add(fl);
                }

            }
            recentDocumentsXtraScrollableControl.Controls.Add(separator);
            recentDocumentsXtraScrollableControl.Controls.Add(headerLabel);
        }

        /// <summary>
        /// Caption is an access-key prefix plus the file name; &amp; marks the next character as
        /// the access key. Index 3 gives "&amp;3   name  ", index 10 gives "1&amp;0   name  " with
        /// 0 as the key, and 11 or more gets no number. The full path goes into the tooltip and
        /// Tag.
        /// </summary>
        private AppMenuFileLabel getLabel(string filePath, int index, SvgImage recentsSpacer)
        {
            AppMenuFileLabel fl = new AppMenuFileLabel();

            fl.Dock = DockStyle.Top;

            // Long names are shortened with an ellipsis inside the text rather than cut at the
            // end.
            fl.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisPath;

            // autoheight set to false and height 21-22 on smallest faces
            fl.AutoHeight = false;
            // Fixed height with AutoHeight off keeps every row the same at each scale.
            fl.Height = DpiUtils.GetScaledDpiValue(22);

            fl.Caption = "";
            if (index < 10)
            {
                fl.Caption += "&" + index + "   ";
            }
            else if (index == 10)
            {
                fl.Caption += "1&0   ";
            }

            fl.Caption += FileUtils.GetFileName(filePath) + "  ";

            // The spacer glyph is sized to 1x1 so it never changes the label height at higher scale factors.
            if (recentsSpacer != null)
            {
                fl.ImageOptions.Glyph.SvgImage = recentsSpacer;
                fl.ImageOptions.Glyph.SvgImageSize = new Size(DpiUtils.GetScaledDpiValue(1), DpiUtils.GetScaledDpiValue(1));
            }

            fl.ShowCheckButton = false;
            fl.ShowToolTips = true;
            fl.ToolTip = filePath;
            fl.LabelClick += new EventHandler(rdLabel_LabelClick);
            fl.Tag = filePath;

            return fl;
        }

        private void rdLabel_LabelClick(object sender, EventArgs e)
        {
            // Tag holds the full path; the menu closes before the open, and the type is detected
            // again.
            AppMenuFileLabel label = ((AppMenuFileLabel)sender);

            applicationMenu1.Manager.CloseMenus();
            OpenFile((string)label.Tag);
        }

        private void clearRecentDocumentsClick(object sender, EventArgs e)
        {
            // The cleared list shows on the next popup, because BeforePopup rebuilds the pane.
            applicationMenu1.Manager.CloseMenus();
            RecentDocumentsHelper.ClearRecentDocuments();
        }

        private void applicationMenu1_BeforePopup(object sender, CancelEventArgs e)
        {
            // Rebuilt on every popup so the pane reflects files opened or cleared since it was
            // last shown.
            refreshRecentDocuments();
        }
    }
}
