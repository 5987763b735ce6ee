/*
 * Exercises batch conversion through BatchWorker, either directly or through a preset file opened
 * by MainForm into a BatchOptionsForm. Every test starts from BatchOptionsHelper's defaults and
 * changes only what it checks: target format, resizing, renaming, overwriting and subfolder
 * handling. Run returns the output paths, and failures show up in Errors with no path returned.
 * Files are written under fresh temporary folders from NewFolder, so tests do not see each other's
 * output.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using fvp3.Data;
using fvp3.Data.Batch;
using fvp3.Forms;
using fvp3.Forms.Batch.Worker;
using fvp3.Helper;
using Xunit;

namespace fvp3.Tests
{
    public class BatchTests
    {
        /// <summary>
        /// Each call makes a new folder named by a fresh GUID under the temp path; the folders are
        /// not removed afterwards.
        /// </summary>
        internal static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>
        /// The input may be a single file or a folder; the category enum is stored by its numeric
        /// value.
        /// </summary>
        private static BatchOptions Options(FileTypeCategory category, string input, string output)
        {
            var bo = BatchOptionsHelper.GetDefaultBatchOptions();
            bo.ConvertFromCategory = (int)category;
            bo.InputFiles.Add(input);
            bo.OutputDirectory = output;
            return bo;
        }

        [Fact]
        public void ConvertFiles_FromPreset_ResizesAndRenamesImages()
        {
            MainFormTests.UseDefaults();
            string input = NewFolder(), output = NewFolder();
            using (var bmp = new Bitmap(20, 10)) bmp.Save(Path.Combine(input, "a.bmp"));
            // A non-image file beside the bitmap; the conversion must skip it without reporting an
            // error.
            File.WriteAllText(Path.Combine(input, "notes.txt"), "not an image");
            var bo = Options(FileTypeCategory.Image, input, output);
            bo.ImageOptions.ConvertTo = FileType.png.Id;
            bo.ImageOptions.IrOption = ImageResizeOption.Percentage;
            // 50 percent of the 20×10 bitmap gives the 10×5 size checked at the end.
            bo.ImageOptions.IrPercentage = 50;
            bo.FileRenameOptions.FrApplyRenameSettings = true;
            // Three leading zeros pad counter 1 to 001, giving img-001.png.
            bo.FileRenameOptions.FrCounterLeadingZeros = 3;
            string preset = Path.Combine(input, "batch.fvp");
            // The options are saved as a preset, so opening it must recreate them in a
            // BatchOptionsForm child.
            BatchOptionsHelper.SaveOptions(bo, preset);

            using (var form = new MainForm())
            {
                form.DoOpenFile(preset);
                // Convert returns a pair: Item1 holds the output paths and Item2 the errors.
                var result = form.MdiChildren.OfType<BatchOptionsForm>().Single().Convert();
                Assert.Empty(result.Item2);
                Assert.Equal(new[] { Path.Combine(output, "img-001.png") }, result.Item1);
            }
            using (var png = Image.FromFile(Path.Combine(output, "img-001.png"))) Assert.Equal(new Size(10, 5), png.Size);
        }

        [Fact]
        public void TextDocuments_ConvertBetweenTextAndWord()
        {
            string dir = NewFolder();
            string txt = Path.Combine(dir, "letter.txt");
            File.WriteAllText(txt, "Dear reader\nsecond line");
            // An empty output directory puts the result beside its input, so letter.txt becomes
            // letter.docx in the same folder under the default text target.
            var bo = Options(FileTypeCategory.Text, txt, "");
            Assert.Equal(Path.Combine(dir, "letter.docx"), new BatchWorker(bo).Run().Single());
            // The line break must survive the round trip into the docx.
            Assert.Equal("Dear reader\nsecond line", DocumentContentHelper.ReadDocxText(Path.Combine(dir, "letter.docx")));

            // Second pass converts that docx to HTML in the same folder.
            bo = Options(FileTypeCategory.Text, Path.Combine(dir, "letter.docx"), dir);
            bo.TextOptionFileTypeId = FileType.html.Id;
            new BatchWorker(bo).Run();
            Assert.Contains("Dear reader", File.ReadAllText(Path.Combine(dir, "letter.html")));
        }

        [Fact]
        public void Spreadsheets_ConvertBetweenCsvAndXlsx()
        {
            string dir = NewFolder();
            File.WriteAllText(Path.Combine(dir, "t.csv"), "name,qty\npen,3");
            var bo = Options(FileTypeCategory.Spreadsheet, Path.Combine(dir, "t.csv"), Path.Combine(dir, "out"));
            string xlsx = new BatchWorker(bo).Run().Single();
            // Row 0 holds the header, so row 1, column 0 is "pen".
            Assert.Equal("pen", DocumentContentHelper.ReadRows(xlsx)[1][0]);

            // With xls as the target the worker returns no file and records exactly one error.
            bo.SpreadsheetConvertFileTypeId = FileType.xls.Id;
            var worker = new BatchWorker(bo);
            Assert.Empty(worker.Run());
            Assert.Single(worker.Errors);
        }

        /// <summary>
        /// Counter ignores prefix, suffix and replacement and gives "img-7" for counter 7 with no
        /// padding; AddReplace turns "holiday trip" into "new_" + "holiday photo" + "-s".
        /// </summary>
        [Theory]
        [InlineData(FileRenamingOption.Counter, "img-7")]
        [InlineData(FileRenamingOption.AddReplace, "new_holiday photo-s")]
        public void Renaming_FollowsTheOption(FileRenamingOption option, string expected)
        {
            var bo = BatchOptionsHelper.GetDefaultBatchOptions();
            var fr = bo.FileRenameOptions;
            fr.FrApplyRenameSettings = true;
            fr.FrOption = option;
            fr.FrAddPrefix = "new_";
            fr.FrAddSuffix = "-s";
            fr.FrReplace = "trip";
            fr.FrWith = "photo";
            Assert.Equal(expected, new BatchWorker(bo).GetOutputName("holiday trip", 7));
        }

        [Fact]
        public void ExistingOutput_IsKeptUnlessOverwriteIsSet()
        {
            string dir = NewFolder();
            File.WriteAllText(Path.Combine(dir, "a.txt"), "new");
            File.WriteAllText(Path.Combine(dir, "a.html"), "old");
            var bo = Options(FileTypeCategory.Text, Path.Combine(dir, "a.txt"), dir);
            bo.TextOptionFileTypeId = FileType.html.Id;
            var worker = new BatchWorker(bo);
            // a.html already exists and overwrite is off, so nothing is returned, one error is
            // recorded and the old content stays.
            Assert.Empty(worker.Run());
            Assert.Single(worker.Errors);
            Assert.Equal("old", File.ReadAllText(Path.Combine(dir, "a.html")));

            bo.OverwriteExistingFiles = true;
            // With overwrite on, the same options produce one file and replace the content.
            Assert.Single(new BatchWorker(bo).Run());
            Assert.Contains("new", File.ReadAllText(Path.Combine(dir, "a.html")));
        }

        [Fact]
        public void Subfolders_KeepTheirStructureWhenAsked()
        {
            string input = NewFolder(), output = NewFolder();
            Directory.CreateDirectory(Path.Combine(input, "sub"));
            File.WriteAllText(Path.Combine(input, "sub", "b.txt"), "b");
            var bo = Options(FileTypeCategory.Text, input, output);
            bo.TextOptionFileTypeId = FileType.rtf.Id;
            // The only file sits in sub, so without IncludeSubfolders nothing is converted.
            Assert.Empty(new BatchWorker(bo).Run());

            bo.IncludeSubfolders = true;
            bo.PreserveDirectoryStructure = true;
            // With both flags, sub/b.txt is written as sub/b.rtf under the output folder.
            Assert.Equal(Path.Combine(output, "sub", "b.rtf"), new BatchWorker(bo).Run().Single());
        }
    }
}
