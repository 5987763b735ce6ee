/*
 * Callback invoked with a file's information once it has been loaded.
 */
namespace fvp3.Helper
{
    public interface IFileInfoLoaderCallbacks
    {
        void OnFileInfoLoaded(fvp3.Data.FileInfo fileInfo);
    }
}
