/*
 * Provides the shared shell of the viewer windows: a scrollable content panel laid out with a
 * file-info control, the path and type of the open file, and the callbacks used to report an
 * opened file. OpenFile stores the path and type, starts loading the file information, then calls
 * the overridable LoadContent, whose result becomes the returned FileOpenResult. Subclasses put
 * their controls into contentPanel.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraLayout;
using fvp3.Controls;
using fvp3.Data;
using fvp3.Helper;
using fvp3.Util;

namespace fvp3.Forms
{
    /// <summary>
    /// What every viewer window shares: the open file, a content area and the file-info panel.
    /// OpenFile records the file, fills the panel and asks the viewer to show the content.
    /// </summary>
    public class FileViewerForm : XtraForm, IFileTypeOpener, IFileInfoLoaderCallbacks
    {
        protected string currentFilePath;
        protected FileType currentFileType;
        protected IFileOpenedCallbacks fileOpenedCallbacks;
        protected readonly XtraScrollableControl contentPanel = new XtraScrollableControl();
        private readonly LayoutControl layoutControl;
        private readonly FileInfoControl fileInfoControl;

        public FileViewerForm()
        {
            Controls.Add(contentPanel);
            var pair = FileInfoHelper.CreateLayoutControl(this, contentPanel, true);
            layoutControl = pair.Item1;
            fileInfoControl = pair.Item2;
            // Null settings count as showing the panel.
            fileInfoControl.Visible = Globals.LocalSettings == null || Globals.LocalSettings.ShowFileInfoPanel;
        }

        public void SetFileOpenCallbacks(IFileOpenedCallbacks callbacks)
        {
            fileOpenedCallbacks = callbacks;
        }

        public virtual FileOpenResult OpenFile(string filePath, FileType fileType)
        {
            // Stored first because the title, the file-info load and LoadContent all read these
            // fields.
            currentFilePath = filePath;
            currentFileType = fileType;
            Text = GetCurrentFileName();
            UpdateFileInfo();
            // A viewer whose LoadContent returns false still has its title set and its file info
            // requested.
            return LoadContent() ? FileOpenResult.True : FileOpenResult.False;
        }

        /// <summary>Shows the file's content; false when this viewer cannot.</summary>
        protected virtual bool LoadContent() { return true; }

        /// <summary>Read-only text filling the content area.</summary>
        protected TextBox ShowText(string text)
        {
            var box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Text = text };
            contentPanel.Controls.Add(box);
            return box;
        }

        public void UpdateFileInfo()
        {
            new FileInfoLoader(this).Execute(currentFilePath, currentFileType, true, true, false);
        }

        public void OnFileInfoLoaded(Data.FileInfo fileInfo)
        {
            // Skips the refresh once the form is disposed, when its controls can no longer be
            // used.
            if (!IsDisposed) fileInfoControl.RefreshFileInfo(fileInfo);
        }

        public string GetCurrentFilePath() { return currentFilePath; }

        public string GetCurrentFileName() { return FileUtils.GetFileName(currentFilePath); }

        /// <summary>
        /// Whatever the panel last showed, which is the info last passed to OnFileInfoLoaded.
        /// </summary>
        public Data.FileInfo GetFileInfo() { return fileInfoControl.GetCurrentFileInfo(); }

        public void ToggleFileInfoView() { FileInfoHelper.ToggleFileInfoView(layoutControl); }

        public virtual bool IsModified() { return false; }

        public virtual bool CloseFile() { return true; }

        public virtual void TearDown() { }
    }
}
