/*
 * Wrappers around System.IO that report failure as false or an empty string. The existence checks
 * treat a null or empty path as absent, and create, delete and copy catch every exception. A cache
 * folder under the system temp path is created on demand by GetTempCacheFilePath, and the clean
 * methods delete the files at its top level.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace fvp3.Util
{
    /// <summary>File and folder helpers; each returns false/empty instead of throwing.</summary>
    public static class FileUtils
    {
        public static bool FileExists(string path) { return !string.IsNullOrEmpty(path) && File.Exists(path); }

        public static bool DirectoryExists(string path) { return !string.IsNullOrEmpty(path) && Directory.Exists(path); }

        public static bool CreateDirectory(string path)
        {
            try { Directory.CreateDirectory(path); return true; }
            catch (Exception) { return false; }
        }

        public static bool DeleteFile(string path)
        {
            // A file that is already absent counts as deleted, so this returns true.
            try { if (File.Exists(path)) File.Delete(path); return true; }
            catch (Exception) { return false; }
        }

        public static bool CopyFile(string from, string to)
        {
            // An existing target file is overwritten.
            try { File.Copy(from, to, true); return true; }
            catch (Exception) { return false; }
        }

        /// <summary>True when a file can be created and deleted in the folder.</summary>
        public static bool IsDirectoryWritable(string path, bool throwIfFails)
        {
            try
            {
                string probe = Path.Combine(path, Path.GetRandomFileName());
                // The probe is opened with a 1-byte buffer and DeleteOnClose, so disposing it
                // removes the file again and leaves the folder as it was.
                using (File.Create(probe, 1, FileOptions.DeleteOnClose)) { }
                return true;
            }
            catch (Exception)
            {
                // Rethrows the original exception, such as UnauthorizedAccessException, for
                // callers that need the reason.
                if (throwIfFails) throw;
                return false;
            }
        }

        public static string GetFileName(string path) { return string.IsNullOrEmpty(path) ? "" : Path.GetFileName(path); }

        public static string GetFileNameWithoutExtension(string path) { return string.IsNullOrEmpty(path) ? "" : Path.GetFileNameWithoutExtension(path); }

        public static string GetFileExtension(string path) { return string.IsNullOrEmpty(path) ? "" : Path.GetExtension(path); }

        /// <summary>
        /// For "a.tar.gz" this gives "gz", and for a path with no extension it gives "".
        /// </summary>
        public static string GetFileExtensionWithoutDot(string path) { return GetFileExtension(path).TrimStart('.'); }

        public static string GetLocalAppDataFolder() { return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData); }

        /// <summary>The program's own file (under Mono the process's main module is the runtime).</summary>
        public static string GetCurrentProcessPath() { return typeof(FileUtils).Assembly.Location; }

        public static string GetCurrentProcessDirectoryWithTrailingBackslash()
        {
            // Either separator is trimmed before one backslash is added, so "C:\app" and "C:\app\"
            // both give "C:\app\".
            return AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/') + "\\";
        }

        private static string tempCacheDir(bool isPublic)
        {
            return Path.Combine(Path.GetTempPath(), isPublic ? "fvp3-public" : "fvp3-cache");
        }

        public static string GetTempCacheFilePath(string fileName)
        {
            // The folder is created on every call; a failure is ignored and the path is still
            // returned.
            CreateDirectory(tempCacheDir(false));
            return Path.Combine(tempCacheDir(false), fileName);
        }

        public static void CleanTempCache() { cleanDir(tempCacheDir(false)); }

        public static void CleanTempPublicCache() { cleanDir(tempCacheDir(true)); }

        private static void cleanDir(string dir)
        {
            if (!Directory.Exists(dir)) return;
            // Only top-level files are deleted. Subfolders stay, and DeleteFile skips any file
            // that cannot be removed.
            foreach (string f in Directory.GetFiles(dir)) DeleteFile(f);
        }
    }
}
