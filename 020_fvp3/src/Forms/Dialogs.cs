/*
 * Builds the application's small modal windows on one base that docks a message label above a
 * bottom row of buttons. Each derived dialog adds its buttons, and the caller reads DialogResult
 * or a property that a button's click callback set. Some dialogs do their own work: one downloads
 * an update installer to the temp folder once it is shown, one edits the stored preferences, one
 * dumps up to 64 KiB of a file as hex, and one hosts batch-conversion options in a property grid.
 * Derived dialogs rely on the message label being Controls[0], which the base constructor ensures
 * by adding it before the button row.
 */
using System;
using System.Drawing;
using System.IO;
using System.Net.Http;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraSplashScreen;
using fvp3.Data;
using fvp3.Data.Batch;
using fvp3.Helper;
using fvp3.Update;
using fvp3.Util;

namespace fvp3.Forms
{
    /// <summary>Base of the small dialogs: fixed border, centred, with a row of buttons at the bottom.</summary>
    public class SimpleDialog : XtraForm
    {
        /// <summary>
        /// Right-to-left flow puts the first button added at the right edge, so each later
        /// AddButton call lands to the left of the earlier ones.
        /// </summary>
        protected readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };

        public SimpleDialog(string title, string message)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(440, 220);
            // Added before the buttons so it is Controls[0], which derived dialogs use to reach
            // it; WinForms docks in reverse of this order, so the bottom row is placed first and
            // the label fills what is left.
            Controls.Add(new Label { Text = message, Dock = DockStyle.Fill, Padding = new Padding(12) });
            Controls.Add(buttons);
        }

        /// <summary>
        /// Setting DialogResult lets the button close a modally shown dialog with that result; the
        /// optional callback runs in the button's Click handler and is how dialogs record which
        /// choice was made.
        /// </summary>
        protected Button AddButton(string text, DialogResult result, Action onClick = null)
        {
            var b = new Button { Text = text, DialogResult = result, AutoSize = true };
            if (onClick != null) b.Click += (s, e) => onClick();
            buttons.Controls.Add(b);
            return b;
        }
    }

    public class AboutForm : SimpleDialog
    {
        public AboutForm() : base(Resources.strings.HelpAbout, Application.ProductName + " " + AppUtils.GetAppVersion())
        {
            AddButton("OK", DialogResult.OK);
        }
    }

    /// <summary>Lists the known file types by category.</summary>
    public class FileTypesForm : SimpleDialog
    {
        public FileTypesForm() : base(Resources.strings.HelpSupportedFileTypes, "")
        {
            var sb = new StringBuilder();
            // Categories come in the order Enum.GetValues returns them; Unknown, Custom and any
            // category with no types are left out, and each other category gives one line of the
            // form 'Category: ext1, ext2'.
            foreach (FileTypeCategory c in Enum.GetValues(typeof(FileTypeCategory)))
            {
                var types = FileType.GetFileTypes(c);
                if (c == FileTypeCategory.Unknown || c == FileTypeCategory.Custom || types.Count == 0) continue;
                sb.AppendLine(c + ": " + string.Join(", ", types.ConvertAll(t => t.Extension)));
            }
            // The base built this label with empty text; it is filled only now that the list is
            // known.
            Controls[0].Text = sb.ToString();
            AddButton("OK", DialogResult.OK);
        }
    }

    public class HelpMeDecideForm : SimpleDialog
    {
        public HelpMeDecideForm() : base(Resources.strings.HomeHelpDecideLink, Resources.strings.HomeWhatToDo)
        {
            AddButton("OK", DialogResult.OK);
        }
    }

    /// <summary>Shown on the first day of a trial; the user may register at once or go on.</summary>
    public class WelcomeForm : SimpleDialog
    {
        public enum WelcomeOption { Continue, Register }

        /// <summary>
        /// Stays Continue, the enum's default, when the window is closed without pressing a button.
        /// </summary>
        public WelcomeOption WelcomeOptionChosen { get; private set; }

        public WelcomeForm() : base(Resources.strings.HomeWelcomeToFVP, Resources.strings.Trial)
        {
            // Added first, so it sits rightmost. Register maps to OK and the plain OK button to
            // Cancel, so callers read this property rather than DialogResult to learn the choice.
            AddButton(Resources.strings.RegFormRegisterButton, DialogResult.OK, () => WelcomeOptionChosen = WelcomeOption.Register);
            AddButton("OK", DialogResult.Cancel, () => WelcomeOptionChosen = WelcomeOption.Continue);
        }
    }

    /// <summary>Offers a new major version.</summary>
    public class UpgradeForm : SimpleDialog
    {
        public enum UserOption { Later, Upgrade, DontShow }

        /// <summary>
        /// Stays Later, the enum's default, if the dialog is closed without pressing a button.
        /// </summary>
        public UserOption SelectedOption { get; private set; }

        public UpgradeForm(UpdateData updateData, bool fromMenu) : base(Resources.strings.RegFormTitle, updateData.new_help_menu)
        {
            AddButton(Resources.strings.RegFormTitle, DialogResult.OK, () => SelectedOption = UserOption.Upgrade);
            // The don't-show-again choice is offered only when the dialog was not opened from the
            // menu.
            if (!fromMenu) AddButton(Resources.strings.Cancel, DialogResult.Cancel, () => SelectedOption = UserOption.DontShow);
            AddButton("OK", DialogResult.Cancel, () => SelectedOption = UserOption.Later);
        }
    }

    /// <summary>Shows what an update brings; Yes means download it.</summary>
    public class UpdateDetailsForm : SimpleDialog
    {
        public UpdateDetailsForm(UpdateData updateData) : base(Resources.strings.CheckForUpdatesTitle, updateData.version + "\n\n" + updateData.notes)
        {
            // Callers test for Yes or No here, not OK or Cancel.
            AddButton(Resources.strings.UpdateDetailsUpdateButton, DialogResult.Yes);
            AddButton(Resources.strings.Cancel, DialogResult.No);
        }
    }

    /// <summary>Downloads the installer named in the update data; closes with Yes once it is saved.</summary>
    public class DownloadUpdateForm : SimpleDialog
    {
        private readonly UpdateData updateData;

        public DownloadUpdateForm(UpdateData updateData) : base(Resources.strings.CheckForUpdatesTitle, Resources.strings.Loading + "...")
        {
            this.updateData = updateData;
            AddButton(Resources.strings.Cancel, DialogResult.Cancel);
            // The download starts once the window is visible, so the loading text is on screen and
            // Cancel can be pressed while it runs.
            Shown += async (s, e) =>
            {
                try
                {
                    using (var client = new HttpClient())
                    {
                        // The whole installer is fetched into memory before being written,
                        // replacing any file already at that path.
                        File.WriteAllBytes(getInstallerFinalLocation(updateData), await client.GetByteArrayAsync(updateData.url));
                    }
                    // On a modally shown form this closes it with Yes, the signal that the
                    // installer now sits at getInstallerFinalLocation.
                    DialogResult = DialogResult.Yes;
                }
                catch (Exception ex)
                {
                    // On failure the form stays open showing the error in the label; only Cancel
                    // or the close box ends it.
                    Controls[0].Text = Resources.strings.Error + ": " + ex.Message;
                }
            };
        }

        /// <summary>
        /// Static so the caller can find the saved installer from the same update data; a version
        /// of 3.2 gives fvp3-setup-3.2.exe in the user's temp folder.
        /// </summary>
        public static string getInstallerFinalLocation(UpdateData updateData)
        {
            return Path.Combine(Path.GetTempPath(), "fvp3-setup-" + updateData.version + ".exe");
        }
    }

    /// <summary>The user's choices; the caller reads them after OK.</summary>
    public class PreferencesForm : SimpleDialog
    {
        private readonly CheckBox singleWindow = new CheckBox { Text = Resources.strings.PrefsSingleWindowMode, AutoSize = true };
        private readonly CheckBox hideInfoPanel = new CheckBox { Text = Resources.strings.FileInfo, AutoSize = true };
        private readonly CheckBox checkUpdates = new CheckBox { Text = Resources.strings.HelpCheckForUpdates, AutoSize = true };
        private readonly ComboBox language = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox skin = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        /// <summary>
        /// The clamped starting index, kept for UserChangedLanguage to compare against.
        /// </summary>
        private readonly int initialLanguage;

        public PreferencesForm() : base(Resources.strings.MenuPreferences, "")
        {
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
            // Replaces the message label with a panel of editors; BringToFront moves the panel to
            // the top of the z-order so it is docked last and fills the space above the button row
            // instead of covering it.
            Controls.Remove(Controls[0]);
            Controls.Add(panel);
            panel.BringToFront();
            language.Items.AddRange(Enum.GetNames(typeof(FvpSupportedLanguage)));
            skin.Items.AddRange(new object[] { "FVP3 Blue", "FVP3 Dark" });
            panel.Controls.AddRange(new Control[] { singleWindow, hideInfoPanel, checkUpdates, new Label { Text = Resources.strings.PrefsUILanguage }, language, new Label { Text = Resources.strings.PrefsUITheme }, skin });
            singleWindow.Checked = Globals.GlobalSettings.SingleWindowMode;
            // The box means hide, so it holds the inverse of the stored show flag.
            hideInfoPanel.Checked = !Globals.LocalSettings.ShowFileInfoPanel;
            checkUpdates.Checked = Globals.LocalSettings.AutoCheckUpdates;
            // Clamped into the list: with five language names a stored 7 becomes 4 and a stored -1
            // becomes 0.
            initialLanguage = Math.Max(0, Math.Min(language.Items.Count - 1, Globals.GlobalSettings.Language));
            language.SelectedIndex = initialLanguage;
            // Only two themes are listed, so any stored value outside 0..1 is pulled to the nearer
            // end.
            skin.SelectedIndex = Math.Max(0, Math.Min(1, Globals.GlobalSettings.Skin));
            AddButton(Resources.strings.Cancel, DialogResult.Cancel);
            AddButton("OK", DialogResult.OK);
        }

        public bool IsSingleWindowModeChecked() { return singleWindow.Checked; }
        public bool IsHideInfoPanelChecked() { return hideInfoPanel.Checked; }
        public bool IsCheckForUpdatesChecked() { return checkUpdates.Checked; }
        /// <summary>
        /// An index in the order Enum.GetNames listed the language names.
        /// </summary>
        public int GetLangCode() { return language.SelectedIndex; }
        public int GetSkinCode() { return skin.SelectedIndex; }
        /// <summary>
        /// Compares with the clamped start, so an out-of-range stored value that the user leaves
        /// alone does not count as a change.
        /// </summary>
        public bool UserChangedLanguage() { return language.SelectedIndex != initialLanguage; }
    }

    /// <summary>A hex and text dump of the start of a file.</summary>
    public class InspectForm : XtraForm
    {
        /// <summary>
        /// 65,536 bytes; a longer file shows only its start, which is 4,096 dump lines.
        /// </summary>
        public const int MaxBytes = 64 * 1024;

        public InspectForm(string filePath)
        {
            Text = Resources.strings.InspectView + " - " + FileUtils.GetFileName(filePath);
            ClientSize = new Size(720, 480);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 9f), Text = HexDump(filePath) });
        }

        /// <summary>Sixteen bytes a line: offset, hex bytes, printable characters.</summary>
        public static string HexDump(string filePath)
        {
            byte[] data;
            // Only up to MaxBytes is requested, so a large file is not loaded whole.
            using (var fs = File.OpenRead(filePath))
            {
                data = new byte[Math.Min(fs.Length, MaxBytes)];
                fs.Read(data, 0, data.Length);
            }
            var sb = new StringBuilder();
            for (int i = 0; i < data.Length; i += 16)
            {
                // The offset as eight hex digits: the third line starts at byte 32 and shows
                // 00000020.
                sb.Append(i.ToString("X8")).Append("  ");
                var text = new StringBuilder();
                for (int j = i; j < i + 16; j++)
                {
                    // Past the end of the data each missing byte becomes three spaces, so the text
                    // column of a short last line lines up with the full lines; a 20-byte file
                    // gives one full line and one with 4 bytes and 12 blank slots.
                    sb.Append(j < data.Length ? data[j].ToString("X2") + " " : "   ");
                    // Only bytes 32 to 126, printable ASCII, appear as characters; control bytes
                    // and anything above 126 become a dot.
                    if (j < data.Length) text.Append(data[j] >= 32 && data[j] < 127 ? (char)data[j] : '.');
                }
                sb.Append(' ').Append(text).Append("\r\n");
            }
            return sb.ToString();
        }
    }

    /// <summary>Batch conversion settings, loaded from a preset file or the defaults.</summary>
    public class BatchOptionsForm : FileViewerForm
    {
        public BatchOptions Options { get; private set; }
        private readonly string presetsFilePath;

        public BatchOptionsForm() : this(null) { }

        public BatchOptionsForm(string presetsFilePath)
        {
            this.presetsFilePath = presetsFilePath;
        }

        /// <summary>
        /// Overrides without calling the base, so this form records no file and loads no file info;
        /// it builds the options editor instead.
        /// </summary>
        public override FileOpenResult OpenFile(string filePath, FileType fileType)
        {
            Text = Resources.strings.HomeConvertFiles;
            BatchOptions bo = null;
            // The defaults replace bo when there is no preset path or when the first item
            // LoadOptions returns is true; otherwise bo keeps what LoadOptions wrote into it.
            if (presetsFilePath == null || BatchOptionsHelper.LoadOptions(presetsFilePath, out bo).Item1)
            {
                bo = BatchOptionsHelper.GetDefaultBatchOptions();
            }
            Options = bo;
            // The grid edits the same object held in Options, so changes made in it are what
            // Convert runs with.
            contentPanel.Controls.Add(new PropertyGrid { Dock = DockStyle.Fill, SelectedObject = bo });
            var convert = new Button { Text = Resources.strings.HomeConvertFiles, Dock = DockStyle.Bottom };
            convert.Click += (s, e) =>
            {
                // Runs synchronously in the click handler; the message gives the number of written
                // files, then one error per line.
                var worker = Convert();
                XtraMessageBox.Show(this, worker.Item1.Count + " " + Resources.strings.HomeConvertFiles + "\n" + string.Join("\n", worker.Item2));
            };
            contentPanel.Controls.Add(convert);
            return FileOpenResult.True;
        }

        /// <summary>Runs the batch with the form's options: the files written and the errors.</summary>
        public Tuple<System.Collections.Generic.List<string>, System.Collections.Generic.List<string>> Convert()
        {
            // Validated before the worker is built, so the worker gets the options as
            // ValidateOptions left them.
            BatchOptionsHelper.ValidateOptions(Options);
            var worker = new Batch.Worker.BatchWorker(Options);
            // Tuple arguments are evaluated left to right, so Run finishes before Errors is read.
            return Tuple.Create(worker.Run(), worker.Errors);
        }
    }

    /// <summary>The start-up splash.</summary>
    public class AppSplashScreen : SplashScreen
    {
        public AppSplashScreen()
        {
            ClientSize = new Size(400, 200);
            Controls.Add(new Label { Text = Application.ProductName, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
        }
    }

    /// <summary>The main form when start-up is refused: it closes as soon as it loads, ending the process.</summary>
    public class SelfClosingForm : Form
    {
        public SelfClosingForm()
        {
            ShowInTaskbar = false;
            // Zero opacity and no taskbar button keep the form from being seen in the moment
            // before it closes.
            Opacity = 0;
            Load += (s, e) => Close();
        }
    }
}
