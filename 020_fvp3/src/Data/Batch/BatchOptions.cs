/*
 * Plain data classes for one batch-conversion preset, with no logic or validation of their own.
 * BatchWorker casts ConvertFromCategory to FileTypeCategory. It looks up ImageOptions.ConvertTo
 * and each of the five target-type id properties as a FileType.Id through
 * FileType.GetFileType(int), so these ints depend on FileType's declaration order.
 */
using System.Collections.Generic;

namespace fvp3.Data.Batch
{
    /// <summary>A batch-conversion preset (.fvp files are this as JSON).</summary>
    public class BatchOptions
    {
        public int ConvertFromCategory { get; set; }
        /// <summary>
        /// Keyed by the category as an int. When the chosen category has an entry with non-null
        /// SelectedTypeIds, those ids replace the default list of accepted input types.
        /// </summary>
        public Dictionary<int, FilterOptions> TypeFilterOptions { get; set; }
        public PdfConvertOptions PdfOptions { get; set; }
        public int TextOptionFileTypeId { get; set; }
        public ImageOptions ImageOptions { get; set; }
        public int AudioOption { get; set; }
        public int VideoOption { get; set; }
        public int EmailOptionFileTypeId { get; set; }
        public int SpreadsheetConvertFileTypeId { get; set; }
        /// <summary>
        /// Each entry may be a file or a folder; folders are searched, and IncludeSubfolders
        /// decides whether nested folders are searched too.
        /// </summary>
        public List<string> InputFiles { get; set; }
        public FileRenameOptions FileRenameOptions { get; set; }
        /// <summary>
        /// Null or empty writes each output beside its input. Otherwise PreserveDirectoryStructure
        /// appends each file's folder relative to the input folder it was found in.
        /// </summary>
        public string OutputDirectory { get; set; }
        public bool IncludeSubfolders { get; set; }
        public bool PreserveDirectoryStructure { get; set; }
        /// <summary>
        /// When false, an existing output file makes that one input fail with an error instead of
        /// being replaced.
        /// </summary>
        public bool OverwriteExistingFiles { get; set; }
    }

    public class FilterOptions
    {
        public List<int> SelectedTypeIds { get; set; }
    }

    public class PdfConvertOptions
    {
        public int PdfConvertToFileTypeId { get; set; }
        public bool PdfAllPages { get; set; }
        public int PdfStartPage { get; set; }
        public int PdfEndPage { get; set; }
        public int PdfDpi { get; set; }
    }

    public class ImageOptions
    {
        public int ConvertTo { get; set; }
        public int JpegQuality { get; set; }
        public bool ImageOptimizePng { get; set; }
        public bool ImageLzwCompression { get; set; }
        /// <summary>
        /// Cast to int and used as an index into no, 90, 180 and 270 degree rotations, so only
        /// values 0 to 3 are valid.
        /// </summary>
        public ImageRotateOption ImageRotate { get; set; }
        public ImageResizeOption IrOption { get; set; }
        public int IrPercentage { get; set; }
        public int IrLongestSide { get; set; }
        public bool IrLongestSideEnlarge { get; set; }
        public int IrShortestSide { get; set; }
        public bool IrShortestSideEnlarge { get; set; }
        public int IrAbsoluteWidth { get; set; }
        public int IrAbsoluteHeight { get; set; }
        public bool IrAbsoluteWidthUseOrig { get; set; }
        public bool IrAbsoluteHeightUseOrig { get; set; }
        public bool IrFixedWH { get; set; }
        public int IrFixedWHVal { get; set; }
        public int IrMaxWidth { get; set; }
        public int IrMaxHeight { get; set; }
        /// <summary>
        /// When a UseOrig flag is set, BatchWorker passes -1 in place of that maximum.
        /// </summary>
        public bool IrMaxWidthUseOrig { get; set; }
        public bool IrMaxHeightUseOrig { get; set; }
    }

    public class FileRenameOptions
    {
        public bool FrApplyRenameSettings { get; set; }
        public FileRenamingOption FrOption { get; set; }
        public string FrBaseFilename { get; set; }
        /// <summary>
        /// Counter mode starts numbering here and adds one for every input file, whether or not
        /// that file converts.
        /// </summary>
        public int FrCounterStartValue { get; set; }
        public int FrCounterLeadingZeros { get; set; }
        public string FrAddPrefix { get; set; }
        public string FrAddSuffix { get; set; }
        public string FrReplace { get; set; }
        public string FrWith { get; set; }
    }
}
