/*
 * Runs one batch preset. It enumerates the input files of the chosen category, takes the target
 * type from the preset, builds each output folder and name, and converts the files one by one. A
 * failure on one file is caught and recorded in Errors, and the loop moves on; Run returns only
 * the paths that were written. Images go through System.Drawing, text through a RichTextBox, and
 * spreadsheets through DocumentContentHelper's row read and write.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using fvp3.Data;
using fvp3.Data.Batch;
using fvp3.Helper;

namespace fvp3.Forms.Batch.Worker
{
    /// <summary>
    /// Converts the batch's input files (files or folders) of the chosen category into the chosen
    /// type, names them as the renaming options say and writes them to the output folder (beside
    /// each input when none is set). Images, text documents and spreadsheets are converted; other
    /// categories are reported as errors.
    /// </summary>
    public class BatchWorker
    {
        private readonly BatchOptions bo;

        /// <summary>
        /// Gains one "path: message" entry per failed input and is never cleared, so a second Run
        /// on the same worker keeps the first run's errors.
        /// </summary>
        public List<string> Errors { get; } = new List<string>();

        public BatchWorker(BatchOptions bo)
        {
            this.bo = bo;
        }

        /// <summary>Returns the paths written.</summary>
        public List<string> Run()
        {
            var written = new List<string>();
            var category = (FileTypeCategory)bo.ConvertFromCategory;
            // Incremented before the try, so a failed file still uses up its number. Starting at
            // 1, if the second of three files fails, the outputs are numbered 1 and 3.
            int counter = bo.FileRenameOptions.FrCounterStartValue;
            foreach (var input in GetInputFiles(category))
            {
                FileType source = FileType.GetFileType(Path.GetExtension(input.Item1));
                // Depends only on the category, so every file in the batch gets the same target
                // type.
                FileType target = GetTargetType(category);
                // An empty OutputDirectory writes beside the input. With
                // PreserveDirectoryStructure, in\a\b\x.png found under folder in goes to out\a\b;
                // without it, every output goes straight to out.
                string dir = string.IsNullOrEmpty(bo.OutputDirectory) ? Path.GetDirectoryName(input.Item1)
                    : bo.PreserveDirectoryStructure ? Path.Combine(bo.OutputDirectory, input.Item2) : bo.OutputDirectory;
                string outPath = Path.Combine(dir, GetOutputName(Path.GetFileNameWithoutExtension(input.Item1), counter++) + "." + target.Extension);
                try
                {
                    // Checked before any folder is made or any file is read, so a kept file costs
                    // only an error entry.
                    if (File.Exists(outPath) && !bo.OverwriteExistingFiles) throw new IOException(Resources.strings.Error + ": " + outPath);
                    Directory.CreateDirectory(dir);
                    // CameraRaw files take the image path too. An xls spreadsheet target, and the
                    // Pdf, Email and all other categories, reach the final throw and are recorded
                    // in Errors.
                    if (category == FileTypeCategory.Image || category == FileTypeCategory.CameraRaw) ConvertImage(input.Item1, outPath, target);
                    else if (category == FileTypeCategory.Text) ConvertText(input.Item1, source, outPath, target);
                    else if (category == FileTypeCategory.Spreadsheet && target != FileType.xls) DocumentContentHelper.WriteRows(outPath, DocumentContentHelper.ReadRows(input.Item1));
                    else throw new NotSupportedException(source.Extension + " -> " + target.Extension);
                    written.Add(outPath);
                }
                catch (Exception ex)
                {
                    Errors.Add(input.Item1 + ": " + ex.Message);
                }
            }
            return written;
        }

        /// <summary>Each file of the category with its folder relative to the input folder it was found in.</summary>
        private IEnumerable<Tuple<string, string>> GetInputFiles(FileTypeCategory category)
        {
            // A filter entry with non-null SelectedTypeIds replaces the helper's default id list
            // outright rather than narrowing it.
            var allowed = BatchOptionsHelper.GetConvertFromTypes(category);
            FilterOptions filter;
            if (bo.TypeFilterOptions.TryGetValue((int)category, out filter) && filter.SelectedTypeIds != null) allowed = filter.SelectedTypeIds;
            foreach (string item in bo.InputFiles)
            {
                // For folder C:\in\ and file C:\in\a\b\x.png, the file's folder loses the 5
                // characters of C:\in and its leading separator, giving a\b. Files directly in the
                // folder, and items that are not folders, get "".
                var files = Directory.Exists(item)
                    ? Directory.GetFiles(item, "*", bo.IncludeSubfolders ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly).Select(f => Tuple.Create(f, Path.GetDirectoryName(f).Substring(item.TrimEnd(Path.DirectorySeparatorChar).Length).TrimStart(Path.DirectorySeparatorChar)))
                    : new[] { Tuple.Create(item, "") };
                // Filters by extension only, through the type id. The iterator is lazy, so folders
                // are listed while Run's loop is already converting.
                foreach (var f in files.Where(f => allowed.Contains(FileType.GetFileType(Path.GetExtension(f.Item1)).Id))) yield return f;
            }
        }

        private FileType GetTargetType(FileTypeCategory category)
        {
            switch (category)
            {
                case FileTypeCategory.Image:
                // Image and CameraRaw share one target; Audio, Video and any other category give
                // unknown.
                case FileTypeCategory.CameraRaw: return FileType.GetFileType(bo.ImageOptions.ConvertTo);
                case FileTypeCategory.Text: return FileType.GetFileType(bo.TextOptionFileTypeId);
                case FileTypeCategory.Spreadsheet: return FileType.GetFileType(bo.SpreadsheetConvertFileTypeId);
                case FileTypeCategory.Pdf: return FileType.GetFileType(bo.PdfOptions.PdfConvertToFileTypeId);
                case FileTypeCategory.Email: return FileType.GetFileType(bo.EmailOptionFileTypeId);
                default: return FileType.unknown;
            }
        }

        /// <summary>
        /// Counter: base name then the counter padded with zeros to FrCounterLeadingZeros digits
        /// ("img-" with 3 gives img-001). AddReplace: prefix + name with the text replaced + suffix.
        /// </summary>
        public string GetOutputName(string name, int counter)
        {
            var fr = bo.FileRenameOptions;
            // With renaming off, the base name is kept, so same-named inputs sent to one folder
            // map to the same output path.
            if (!fr.FrApplyRenameSettings) return name;
            // PadLeft only widens: counter 12 with 3 zeros gives 012, but 1234 stays 1234. The
            // original name is ignored in this mode.
            if (fr.FrOption == FileRenamingOption.Counter) return fr.FrBaseFilename + counter.ToString().PadLeft(fr.FrCounterLeadingZeros, '0');
            // Any other option lands here. It replaces every case-sensitive occurrence; a null
            // FrWith counts as empty, and a null prefix or suffix adds nothing.
            if (!string.IsNullOrEmpty(fr.FrReplace)) name = name.Replace(fr.FrReplace, fr.FrWith ?? "");
            return fr.FrAddPrefix + name + fr.FrAddSuffix;
        }

        private void ConvertImage(string inPath, string outPath, FileType target)
        {
            var o = bo.ImageOptions;
            using (var src = new Bitmap(inPath))
            {
                // Rotating before sizing means the dimensions read next are the rotated ones: a
                // 4000x3000 image turned 90 degrees is resized from 3000x4000.
                src.RotateFlip(new[] { RotateFlipType.RotateNoneFlipNone, RotateFlipType.Rotate90FlipNone, RotateFlipType.Rotate180FlipNone, RotateFlipType.Rotate270FlipNone }[(int)o.ImageRotate]);
                int w = src.Width, h = src.Height;
                // An IrOption without a case here keeps the rotated size.
                switch (o.IrOption)
                {
                    case ImageResizeOption.Percentage: ImageResizeHelper.GetPercentageDims(o.IrPercentage, src.Width, src.Height, out w, out h); break;
                    case ImageResizeOption.LongestSide: ImageResizeHelper.GetLongestSideDims(o.IrLongestSideEnlarge, src.Width, src.Height, o.IrLongestSide, out w, out h); break;
                    case ImageResizeOption.ShortestSide: ImageResizeHelper.GetShortestSideDims(o.IrShortestSideEnlarge, src.Width, src.Height, o.IrShortestSide, out w, out h); break;
                    // Setting one UseOrig flag and not the other can change the aspect ratio.
                    case ImageResizeOption.AbsoluteSize: w = o.IrAbsoluteWidthUseOrig ? w : o.IrAbsoluteWidth; h = o.IrAbsoluteHeightUseOrig ? h : o.IrAbsoluteHeight; break;
                    case ImageResizeOption.FixedWH: ImageResizeHelper.GetFixedWidthHeightDims(o.IrFixedWH, o.IrFixedWHVal, src.Width, src.Height, out w, out h); break;
                    case ImageResizeOption.MaxWH: ImageResizeHelper.GetMaxWidthAndHeightDims(src.Width, src.Height, o.IrMaxWidthUseOrig ? -1 : o.IrMaxWidth, o.IrMaxHeightUseOrig ? -1 : o.IrMaxHeight, out w, out h); break;
                }
                using (var dst = new Bitmap(src, w, h))
                {
                    if (target == FileType.jpg)
                    {
                        var codec = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
                        var ps = new EncoderParameters(1);
                        // The JPEG quality must be passed as a long; the other targets are saved
                        // with default encoder settings.
                        ps.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)o.JpegQuality);
                        dst.Save(outPath, codec, ps);
                    }
                    else if (target == FileType.png) dst.Save(outPath, ImageFormat.Png);
                    else if (target == FileType.bmp) dst.Save(outPath, ImageFormat.Bmp);
                    else if (target == FileType.tiff) dst.Save(outPath, ImageFormat.Tiff);
                    else throw new NotSupportedException(target.Extension);
                }
            }
        }

        private static void ConvertText(string inPath, FileType source, string outPath, FileType target)
        {
            using (var box = new RichTextBox())
            {
                // Sources are tried in this order: rtf by its type, then any file that
                // IsWordprocessingML accepts by content, then txt and diz read as plain text.
                if (source == FileType.rtf) box.LoadFile(inPath, RichTextBoxStreamType.RichText);
                else if (DocumentContentHelper.IsWordprocessingML(inPath)) box.Text = DocumentContentHelper.ReadDocxText(inPath);
                else if (source == FileType.txt || source == FileType.diz) box.Text = File.ReadAllText(inPath);
                else throw new NotSupportedException(source.Extension + " -> " + target.Extension);
                // Only an rtf target keeps formatting loaded from rtf. The docx, txt and html
                // targets are written from the plain text alone, and html escapes it inside a pre
                // block.
                if (target == FileType.docx) DocumentContentHelper.WriteDocx(outPath, box.Text);
                else if (target == FileType.rtf) box.SaveFile(outPath, RichTextBoxStreamType.RichText);
                else if (target == FileType.txt) File.WriteAllText(outPath, box.Text);
                else if (target == FileType.html) File.WriteAllText(outPath, "<html><body><pre>" + System.Net.WebUtility.HtmlEncode(box.Text) + "</pre></body></html>");
                else throw new NotSupportedException(source.Extension + " -> " + target.Extension);
            }
        }
    }
}
