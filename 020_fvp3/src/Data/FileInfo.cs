/*
 * Data holders for the file-info panel: one file's path and type, plus titled groups of name/value
 * rows.
 */
using System;
using System.Collections.Generic;

namespace fvp3.Data
{
    /// <summary>What the file-info panel shows for one file.</summary>
    public class FileInfo
    {
        public string FilePath { get; set; }
        public FileType FileType { get; set; }
        public FileInfoGroup GeneralFileInfo { get; set; }
        /// <summary>
        /// Starts empty rather than null, so groups can be added at once.
        /// </summary>
        public List<FileInfoGroup> SpecificFileInfoGroups { get; set; } = new List<FileInfoGroup>();
        public FileInfoGroup ExifToolFileInfo { get; set; }
        public FileInfoGroup FileInfoDotComData { get; set; }
    }

    /// <summary>A titled list of name/value rows.</summary>
    public class FileInfoGroup
    {
        public FileInfoGroup() { }

        public FileInfoGroup(string title) { Title = title; }

        /// <summary>
        /// Appends to Items, which starts empty, so a new group takes rows at once. Rows keep
        /// insertion order, and duplicate names are kept.
        /// </summary>
        public void AddItem(string name, string value) { Items.Add(Tuple.Create(name, value)); }

        public string Title { get; set; }
        public string SubTitle { get; set; }
        public int PixelOffset { get; set; }
        public List<Tuple<string, string>> Items { get; set; } = new List<Tuple<string, string>>();
    }
}
