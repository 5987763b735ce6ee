/*
 * Puts a file-info panel beside a form's content, shows or hides that panel, and turns a loaded
 * FileInfo into plain text that can be saved through a dialog. GetFileInfoPlainText, WriteFileInfo
 * and DoSaveFileInfo form one chain from a FileInfo to a text file. FileInfoLoader builds the
 * general group from the file system and hands the result straight to its callback.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraLayout;
using fvp3.Controls;

namespace fvp3.Helper
{
    public static class FileInfoHelper
    {
        /// <summary>
        /// Puts the form's content and a file-info panel side by side in a new layout control on the
        /// form; the panel starts at the saved width.
        /// </summary>
        public static Tuple<LayoutControl, FileInfoControl> CreateLayoutControl(Form form, Control content, bool dockContent)
        {
            var layout = new LayoutControl { Dock = DockStyle.Fill };
            var info = new FileInfoControl { Dock = DockStyle.Right };
            // Without loaded local settings the panel keeps its default width; otherwise the saved
            // width goes through DpiUtils.GetScaledDpiValue first.
            if (Globals.LocalSettings != null) info.Width = Util.DpiUtils.GetScaledDpiValue(Globals.LocalSettings.FileInfoPanelWidth);
            form.Controls.Remove(content);
            if (dockContent) content.Dock = DockStyle.Fill;
            layout.Controls.Add(content);
            layout.Controls.Add(info);
            form.Controls.Add(layout);
            // WinForms docks the front-most control last, so the fill-docked layout takes only the
            // space that other docked controls on the form leave free.
            layout.BringToFront();
            return Tuple.Create(layout, info);
        }

        /// <summary>Shows the file-info panel of the layout if hidden, hides it if shown.</summary>
        public static void ToggleFileInfoView(LayoutControl layout)
        {
            // Flips each FileInfoControl placed directly inside the layout; if the layout holds
            // none, nothing changes.
            foreach (Control c in layout.Controls)
            {
                if (c is FileInfoControl) c.Visible = !c.Visible;
            }
        }

        /// <summary>Every group as a title line followed by "name: value" lines.</summary>
        public static string GetFileInfoPlainText(Data.FileInfo fileInfo)
        {
            var sb = new StringBuilder();
            if (fileInfo == null) return "";
            // Groups come out in a fixed order: the general group first, then the specific groups
            // in their order, then the ExifTool group. Null groups are skipped below.
            var groups = new System.Collections.Generic.List<Data.FileInfoGroup> { fileInfo.GeneralFileInfo };
            groups.AddRange(fileInfo.SpecificFileInfoGroups);
            groups.Add(fileInfo.ExifToolFileInfo);
            foreach (var g in groups)
            {
                if (g == null) continue;
                sb.AppendLine(g.Title);
                // For example, the item ("Size", "1,024 bytes") becomes the line "Size: 1,024
                // bytes".
                foreach (var item in g.Items) sb.AppendLine(item.Item1 + ": " + item.Item2);
                sb.AppendLine();
            }
            return sb.ToString();
        }

        public static void WriteFileInfo(Data.FileInfo fileInfo, string path)
        {
            File.WriteAllText(path, GetFileInfoPlainText(fileInfo));
        }

        public static void DoSaveFileInfo(Data.FileInfo fileInfo)
        {
            // The suggested name keeps the full file name and adds .txt, so photo.jpg becomes
            // photo.jpg.txt.
            using (var dlg = new SaveFileDialog { Filter = "Text (*.txt)|*.txt", FileName = Path.GetFileName(fileInfo.FilePath) + ".txt" })
            {
                if (dlg.ShowDialog() != DialogResult.OK) return;
                // Write errors are shown in a message box and not thrown; cancelling the dialog
                // writes nothing.
                try { WriteFileInfo(fileInfo, dlg.FileName); }
                catch (Exception ex)
                {
                    XtraMessageBox.Show(ex.Message, Resources.strings.Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }
    }

    /// <summary>Gathers the general facts of a file and hands them to the caller.</summary>
    public class FileInfoLoader
    {
        private readonly IFileInfoLoaderCallbacks callbacks;

        public FileInfoLoader(IFileInfoLoaderCallbacks callbacks)
        {
            this.callbacks = callbacks;
        }

        public void Execute(string filePath, Data.FileType fileType, bool general, bool specific, bool exif)
        {
            // The callback runs on the calling thread before Execute returns.
            callbacks.OnFileInfoLoaded(Load(filePath, fileType));
        }

        public static Data.FileInfo Load(string filePath, Data.FileType fileType)
        {
            var info = new Data.FileInfo { FilePath = filePath, FileType = fileType };
            var g = new Data.FileInfoGroup { Title = Resources.strings.FileInfo };
            var fi = new System.IO.FileInfo(filePath);
            g.Items.Add(Tuple.Create("Name", fi.Name));
            g.Items.Add(Tuple.Create("Folder", fi.DirectoryName));
            // Name and folder are always added; size and dates are added only for a file that
            // exists.
            if (fi.Exists)
            {
                // N0 groups thousands by the current culture, so 1234567 gives "1,234,567 bytes"
                // in English cultures.
                g.Items.Add(Tuple.Create("Size", fi.Length.ToString("N0") + " bytes"));
                g.Items.Add(Tuple.Create("Created", fi.CreationTime.ToString()));
                g.Items.Add(Tuple.Create("Modified", fi.LastWriteTime.ToString()));
            }
            info.GeneralFileInfo = g;
            // The title is the upper-cased extension without its dot, so report.pdf gives PDF.
            info.FileInfoDotComData = new Data.FileInfoGroup { Title = fi.Extension.TrimStart('.').ToUpperInvariant() };
            if (fileType != null && fileType != Data.FileType.unknown)
            {
                info.FileInfoDotComData.Items.Add(Tuple.Create("Type", fileType.Category.ToString()));
            }
            return info;
        }
    }
}
