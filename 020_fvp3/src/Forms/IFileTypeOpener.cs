/*
 * Contract for a per-type viewer: open a file, report its path, name, info and modified state,
 * then close it and tear down.
 */
using fvp3.Data;
using System;
using System.Windows.Forms;

namespace fvp3.Forms
{
    public enum FileOpenResult
    {
        True,
        False,
        Cancel,
        /// <summary>
        /// OK aliases True, so the two compare equal.
        /// </summary>
        OK = True
    }

    public interface IFileTypeOpener
    {
        FileOpenResult OpenFile(String filePath, FileType fileType);
        string GetCurrentFilePath();
        string GetCurrentFileName();
        fvp3.Data.FileInfo GetFileInfo();
        void ToggleFileInfoView();
        bool IsModified();
        bool CloseFile();
        void TearDown();
    }
}
