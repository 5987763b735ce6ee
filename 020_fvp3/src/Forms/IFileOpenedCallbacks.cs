/*
 * Callback receiving the form, path and type of an opened file, with an error flag.
 */
using fvp3.Data;
using System.Windows.Forms;

namespace fvp3.Forms
{
    public interface IFileOpenedCallbacks
    {
        void FileOpenedCallback(Form form, string filePath, FileType fileType, bool error);
    }
}
