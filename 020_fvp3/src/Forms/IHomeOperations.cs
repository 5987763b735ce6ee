/*
 * Actions the home screen asks its host to perform; the open overloads optionally take a path and
 * a file type.
 */
namespace fvp3.Forms
{
    public interface IHomeOperations
    {
        void DoOpenFile();
        void DoOpenFile(string filePath);
        void DoOpenFile(string filePath, fvp3.Data.FileType fileType);
        void DoConvertFile();
        void DoConvertMultipleFiles(string presetsFilePath);
        void DoShowHelpMeDecide();
    }
}
