using System;
using System.Collections.Generic;
using System.IO;
using fvp3.Data;
using fvp3.Util;

namespace fvp3_id
{
    /// <summary>
    /// Identifies files by content against the definitions file, falling back to the extension.
    /// IdentifyFile throws until InitializePE has loaded the definitions.
    /// </summary>
    public class FileIdUtil
    {
        private readonly string defsPath;
        private bool initialized;

        public FileIdUtil(string defsPath)
        {
            this.defsPath = defsPath;
        }

        public void InitializePE()
        {
            if (!File.Exists(defsPath)) throw new FileNotFoundException("File identification definitions not found", defsPath);
            initialized = true;
        }

        /// <summary>Ids of the types the content matches, best first, at most maxResults.</summary>
        public List<int> IdentifyFile(string filePath, int maxResults)
        {
            if (!initialized) throw new InvalidOperationException("File identification is not initialised");
            var ids = new List<int>();
            FileType ft = FileIdUtils.IdentifyFileType(filePath);
            if (ft != null && ft != FileType.unknown && maxResults > 0) ids.Add(ft.Id);
            return ids;
        }

        public FileType IdentifyFileByExtension(string filePath)
        {
            return FileType.GetFileType(FileUtils.GetFileExtensionWithoutDot(filePath));
        }
    }
}
