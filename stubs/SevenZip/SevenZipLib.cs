// Stand-in for SevenZipLib/SevenZipExtractor (7-Zip archive reading). Only the members fvp3 calls,
// backed by the framework's zip reader, so it reads zip-based archives (.pages/.key) only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using SevenZipExtractor;

namespace SevenZipLib
{
    public class SevenZipArchive : IEnumerable<ArchiveEntry>, IDisposable
    {
        private readonly ZipArchive zip;

        public SevenZipArchive(string path) { zip = ZipFile.OpenRead(path); }

        public IEnumerator<ArchiveEntry> GetEnumerator()
        {
            foreach (var e in zip.Entries) yield return new ArchiveEntry(e);
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        public void Dispose() { zip.Dispose(); }
    }
}

namespace SevenZipExtractor
{
    public class ArchiveEntry
    {
        private readonly ZipArchiveEntry entry;

        internal ArchiveEntry(ZipArchiveEntry entry) { this.entry = entry; }

        /// <summary>The path inside the archive with Windows separators, as 7-Zip reports it.</summary>
        public string FileName { get { return entry.FullName.Replace('/', '\\'); } }

        public void Extract(Stream output)
        {
            using (var s = entry.Open()) s.CopyTo(output);
        }
    }
}
