/*
 * Builds, loads, saves and repairs batch conversion settings. The per-category convert-from id
 * lists feed both the fixed category ordering and the filter cleanup in ValidateOptions. Defaults
 * come from a BatchOptions whose sub-objects start null, and ValidateOptions fills each one from
 * the private default builders. ValidateOptions also runs after every load, so settings read from
 * disk end up with non-null members, enums in range and numeric fields clamped.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using fvp3.Data;
using fvp3.Data.Batch;
using Newtonsoft.Json;

namespace fvp3.Helper {
  class BatchOptionsHelper {
    /// <summary>
    /// Starting value for every size field in the default image options. ImageMaxSize is the upper
    /// clamp for those fields and RenamingMaxLeadingZeros caps counter padding; ValidateOptions
    /// enforces both.
    /// </summary>
    public const int ImageDefaultSize = 128;
    public const int ImageMaxSize = 10000;
    public const int RenamingMaxLeadingZeros = 10;

    /// <summary>
    /// Returns the ids of the types accepted as input for a category. Pdf gives only the pdf id;
    /// every other category gives the types listed for it, minus the exclusions below.
    /// </summary>
    public static List<int> GetConvertFromTypes(FileTypeCategory fileTypeCategory) {
      if (fileTypeCategory.Equals(FileTypeCategory.Pdf)) {
        return new List<int> {
          FileType.pdf.Id
        };
      }
      List<FileType> fileTypes = FileType.GetFileTypes(fileTypeCategory);
      switch (fileTypeCategory) {
        case FileTypeCategory.Text:
          // The Remove calls act on the list that GetFileTypes returned; categories without a case
          // keep their full list.
          fileTypes.Remove(FileType.diz);
          fileTypes.Remove(FileType.pages);
          break;
        case FileTypeCategory.Visio:
          fileTypes.Remove(FileType.vss);
          fileTypes.Remove(FileType.vssx);
          break;
        case FileTypeCategory.Presentation:
          fileTypes.Remove(FileType.key);
          break;
        case FileTypeCategory.Image:
          fileTypes.Remove(FileType.pict);
          fileTypes.Remove(FileType.pct);
          fileTypes.Remove(FileType.pic);
          break;
      }
      List<int> ids = new List<int>();
      foreach (FileType ft in fileTypes) {
        ids.Add(ft.Id);
      }
      return ids;
    }

    /// <summary>
    /// Pairs each category with its convert-from ids in a fixed order. Spreadsheet is not in this
    /// list, so ValidateOptions never cleans Spreadsheet filter selections.
    /// </summary>
    public static List<Tuple<FileTypeCategory, List<int>>> GetOrderedConvertFromTypes() {
      List<Tuple<FileTypeCategory, List<int>>> ret = new List<Tuple<FileTypeCategory, List<int>>>();
      List<FileTypeCategory> fileCategories = new List<FileTypeCategory>();
      fileCategories.Add(FileTypeCategory.Pdf);
      fileCategories.Add(FileTypeCategory.Text);
      fileCategories.Add(FileTypeCategory.Presentation);
      fileCategories.Add(FileTypeCategory.Visio);
      fileCategories.Add(FileTypeCategory.Image);
      fileCategories.Add(FileTypeCategory.CameraRaw);
      fileCategories.Add(FileTypeCategory.Audio);
      fileCategories.Add(FileTypeCategory.Video);
      fileCategories.Add(FileTypeCategory.Email);
      foreach (FileTypeCategory ftc in fileCategories) {
        ret.Add(new Tuple<FileTypeCategory, List<int>>(ftc, GetConvertFromTypes(ftc)));
      }
      return ret;
    }

    /*
     * Returns a comma separated list of printable file types (as extensions) that is specific to the file type
     * category.  In some cases (such as Email), there are too many types that will be displayed.  The given string
     * will have "etc." appended to it in those cases.
     */
    public static string GetDropDownListCategoryPrintableTypes(FileTypeCategory fileTypeCategory) {
      // Each case adds a few sample types, and only Pdf turns off the trailing etc. A category
      // with no case leaves the list empty and returns an empty string without etc., because the
      // suffix is only added inside the count check.
      List<FileType> types = new List<FileType>();
      bool add_etc = true;
      switch (fileTypeCategory) {
        case FileTypeCategory.Pdf:
          types.Add(FileType.pdf);
          add_etc = false;
          break;
        case FileTypeCategory.Text:
          types.Add(FileType.doc);
          types.Add(FileType.docx);
          types.Add(FileType.odt);
          types.Add(FileType.txt);
          break;
        case FileTypeCategory.Spreadsheet:
          types.Add(FileType.xls);
          types.Add(FileType.xlsx);
          types.Add(FileType.csv);
          break;
        case FileTypeCategory.Presentation:
          types.Add(FileType.ppt);
          types.Add(FileType.pptx);
          types.Add(FileType.ppsx);
          types.Add(FileType.odp);
          break;
        case FileTypeCategory.Audio:
          types.Add(FileType.m4a);
          types.Add(FileType.mp3);
          types.Add(FileType.ogg);
          types.Add(FileType.wav);
          break;
        case FileTypeCategory.Video:
          types.Add(FileType.avi);
          types.Add(FileType.mov);
          types.Add(FileType.mp4);
          types.Add(FileType.wmv);
          break;
        case FileTypeCategory.Image:
          types.Add(FileType.bmp);
          types.Add(FileType.jpg);
          types.Add(FileType.png);
          types.Add(FileType.tiff);
          break;
        case FileTypeCategory.CameraRaw:
          types.Add(FileType.arw);
          types.Add(FileType.cr2);
          types.Add(FileType.dng);
          types.Add(FileType.nrw);
          break;
        case FileTypeCategory.Email:
          types.Add(FileType.msg);
          types.Add(FileType.eml);
          types.Add(FileType.dat);
          break;
        case FileTypeCategory.Visio:
          types.Add(FileType.vsd);
          types.Add(FileType.vsdx);
          types.Add(FileType.vdw);
          types.Add(FileType.vdx);
          break;
      }
      string ret = "";
      if (types.Count > 0) {
        for (int i = 0; i < types.Count; i++) {
          // The separator goes before every entry except the first, so there is no leading or
          // trailing comma.
          if (i > 0) {
            ret += ", ";
          }
          ret += "*." + types[i].Extension;
        }
        if (add_etc) {
          ret += ", etc.";
        }
      }
      return ret;
    }

    public static BatchOptions GetDefaultBatchOptions() {
      // ValidateOptions below fills the null sub-objects from the private default builders. The
      // text, email and spreadsheet targets and the audio and video indices are set directly here.
      BatchOptions bo = new BatchOptions {
        ConvertFromCategory = (int)FileTypeCategory.NoneSelected,
        TypeFilterOptions = null,
        PdfOptions = null,
        TextOptionFileTypeId = FileType.docx.Id,
        ImageOptions = null,
        AudioOption = AVConvertHelper.GetDefaultAudioOptionIndex(),
        VideoOption = AVConvertHelper.GetDefaultVideoOptionIndex(),
        EmailOptionFileTypeId = FileType.msg.Id,
        SpreadsheetConvertFileTypeId = FileType.xlsx.Id,
        InputFiles = null,
        FileRenameOptions = null,
        OutputDirectory = "",
        IncludeSubfolders = false,
        PreserveDirectoryStructure = false,
        OverwriteExistingFiles = false
      };
      ValidateOptions(bo);
      return bo;
    }

    private static PdfConvertOptions GetDefaultPdfOptions() {
      // Start and end page both begin at 1, which already satisfies the page clamps in
      // ValidateOptions.
      return new PdfConvertOptions {
        PdfConvertToFileTypeId = FileType.pdf.Id,
        PdfAllPages = true,
        PdfStartPage = 1,
        PdfEndPage = 1,
        PdfDpi = 144
      };
    }

    private static ImageOptions GetDefaultImageOptions() {
      // Every size field starts at ImageDefaultSize and the percentage at 50. These values lie
      // inside the ranges ValidateOptions enforces: 1 to ImageMaxSize for sizes and 1 to 99 for
      // the percentage.
      return new ImageOptions {
        ConvertTo = FileType.jpg.Id,
        JpegQuality = 90,
        ImageOptimizePng = true,
        ImageLzwCompression = true,
        ImageRotate = ImageRotateOption.Rotate0,
        IrOption = ImageResizeOption.None,
        IrPercentage = 50,
        IrLongestSide = ImageDefaultSize,
        IrLongestSideEnlarge = true,
        IrShortestSide = ImageDefaultSize,
        IrShortestSideEnlarge = true,
        IrAbsoluteWidth = ImageDefaultSize,
        IrAbsoluteHeight = ImageDefaultSize,
        IrAbsoluteWidthUseOrig = false,
        IrAbsoluteHeightUseOrig = false,
        IrFixedWH = true,
        IrFixedWHVal = ImageDefaultSize,
        IrMaxWidth = ImageDefaultSize,
        IrMaxHeight = ImageDefaultSize,
        IrMaxWidthUseOrig = false,
        IrMaxHeightUseOrig = false
      };
    }

    private static FileRenameOptions GetDefaultFileRenameOptions() {
      // A counter start of 1 and zero leading zeros sit at the low ends of the ranges
      // ValidateOptions clamps to.
      return new FileRenameOptions {
        FrApplyRenameSettings = false,
        FrOption = FileRenamingOption.Counter,
        FrBaseFilename = "img-",
        FrCounterStartValue = 1,
        FrCounterLeadingZeros = 0,
        FrAddPrefix = "",
        FrAddSuffix = "",
        FrReplace = "",
        FrWith = ""
      };
    }

    /// <summary>
    /// Deserializes the JSON file into bo and repairs it with ValidateOptions. Any failure in
    /// opening, parsing or validating is caught and reported as (true, message); otherwise the
    /// result is (false, null). bo keeps whatever deserialization assigned, so it can be non-null
    /// even when the tuple reports an error.
    /// </summary>
    public static Tuple<bool, string> LoadOptions(string filePath, out BatchOptions bo) {
      // returns if there was an error and the last error string
      string lastError = null;
      bool hasError = false;
      bo = null;
      try {
        using (StreamReader sr = File.OpenText(filePath)) {
          JsonSerializer s = new JsonSerializer();
          // If deserialization returns null, ValidateOptions throws on it, and the catch reports
          // that as an error.
          bo = (BatchOptions)s.Deserialize(sr, typeof(BatchOptions));
          ValidateOptions(bo);
        }
      }
      catch (Exception ex) {
        hasError = true;
        lastError = ex.Message;
      }
      return new Tuple<bool, string>(hasError, lastError);
    }

    public static Tuple<bool, string> SaveOptions(BatchOptions bo, string filePath) {
      // returns if there was an error and the last error string
      bool hasError = false;
      string lastError = null;
      try {
        // File.CreateText replaces any existing file at filePath, and bo is written as it stands
        // without validation.
        using (StreamWriter sw = File.CreateText(filePath)) {
          JsonSerializer serializer = new JsonSerializer();
          serializer.Serialize(sw, bo);
        }
      }
      catch (Exception ex) {
        hasError = true;
        lastError = ex.Message;
      }
      return new Tuple<bool, string>(hasError, lastError);
    }

    /// <summary>
    /// Repairs bo in place. Null members get defaults, filter selections shrink to valid ids, and
    /// numeric and enum fields are forced into range. bo itself must be non-null.
    /// </summary>
    public static void ValidateOptions(BatchOptions bo) {
      if (bo.PdfOptions == null) {
        bo.PdfOptions = GetDefaultPdfOptions();
      }
      if (bo.ImageOptions == null) {
        bo.ImageOptions = GetDefaultImageOptions();
      }
      if (bo.InputFiles == null) {
        bo.InputFiles = new List<string>();
      }
      if (bo.FileRenameOptions == null) {
        bo.FileRenameOptions = GetDefaultFileRenameOptions();
      }
      if (bo.TypeFilterOptions == null) {
        bo.TypeFilterOptions = new Dictionary<int, FilterOptions>();
      }
      // For each ordered category that has a stored filter, this keeps only selected ids that are
      // valid convert-from ids for that category and drops duplicates. It stores null when nothing
      // survives. Example: with only id 3 valid, [3, 3, 99] becomes [3], and [99] becomes null. A
      // filter whose SelectedTypeIds is already null is left unchanged.
      foreach (Tuple<FileTypeCategory, List<int>> t in BatchOptionsHelper.GetOrderedConvertFromTypes()) {
        if (bo.TypeFilterOptions.ContainsKey((int)t.Item1)) {
          FilterOptions to;
          bo.TypeFilterOptions.TryGetValue((int)t.Item1, out to);
          List<int> tempList = new List<int>();
          if (to.SelectedTypeIds != null) {
            foreach (int i in to.SelectedTypeIds) {
              if (t.Item2.Contains(i) && !tempList.Contains(i)) {
                tempList.Add(i);
              }
            }
            if (tempList.Count > 0) {
              to.SelectedTypeIds = tempList;
            } else {
              to.SelectedTypeIds = null;
            }
            bo.TypeFilterOptions[(int)t.Item1] = to;
          }
        }
      }
      // Audio and video choices are indices into the AVConvertHelper option lists; an index
      // outside 0 to Count-1 falls back to the default index.
      if (bo.AudioOption < 0 || bo.AudioOption >= AVConvertHelper.GetAudioConvertOptions().Count) {
        bo.AudioOption = AVConvertHelper.GetDefaultAudioOptionIndex();
      }
      if (bo.VideoOption < 0 || bo.VideoOption >= AVConvertHelper.GetVideoConvertOptions().Count) {
        bo.VideoOption = AVConvertHelper.GetDefaultVideoOptionIndex();
      }
      // Start is raised to at least 1, then end is raised to at least start. Start 0 with end -3
      // gives 1 and 1; start 5 with end 2 gives 5 and 5.
      bo.PdfOptions.PdfStartPage = Math.Max(1, bo.PdfOptions.PdfStartPage);
      bo.PdfOptions.PdfEndPage = Math.Max(1, Math.Max(bo.PdfOptions.PdfStartPage, bo.PdfOptions.PdfEndPage));
      // Quality is clamped to 0..100 and the resize percentage to 1..99. A quality of 150 becomes
      // 100, and a percentage of 0 becomes 1.
      bo.ImageOptions.JpegQuality = Math.Max(0, Math.Min(100, bo.ImageOptions.JpegQuality));
      bo.ImageOptions.IrPercentage = Math.Max(1, Math.Min(99, bo.ImageOptions.IrPercentage));
      // Every dimension is clamped to 1..ImageMaxSize, so 0 becomes 1 and 20000 becomes 10000.
      bo.ImageOptions.IrLongestSide = Math.Max(1, Math.Min(ImageMaxSize, bo.ImageOptions.IrLongestSide));
      bo.ImageOptions.IrShortestSide = Math.Max(1, Math.Min(ImageMaxSize, bo.ImageOptions.IrShortestSide));
      bo.ImageOptions.IrAbsoluteWidth = Math.Max(1, Math.Min(ImageMaxSize, bo.ImageOptions.IrAbsoluteWidth));
      bo.ImageOptions.IrAbsoluteHeight = Math.Max(1, Math.Min(ImageMaxSize, bo.ImageOptions.IrAbsoluteHeight));
      bo.ImageOptions.IrFixedWHVal = Math.Max(1, Math.Min(ImageMaxSize, bo.ImageOptions.IrFixedWHVal));
      bo.ImageOptions.IrMaxWidth = Math.Max(1, Math.Min(ImageMaxSize, bo.ImageOptions.IrMaxWidth));
      bo.ImageOptions.IrMaxHeight = Math.Max(1, Math.Min(ImageMaxSize, bo.ImageOptions.IrMaxHeight));
      // A value below 0 or above the largest defined member is reset to the default. A value
      // inside that span that names no defined member passes unchanged.
      if (bo.ImageOptions.ImageRotate < 0 || bo.ImageOptions.ImageRotate > Enum.GetValues(typeof(ImageRotateOption)).Cast<ImageRotateOption>().Max()) {
        bo.ImageOptions.ImageRotate = ImageRotateOption.Rotate0;
      }
      if (bo.ImageOptions.IrOption < 0 || bo.ImageOptions.IrOption > Enum.GetValues(typeof(ImageResizeOption)).Cast<ImageResizeOption>().Max()) {
        bo.ImageOptions.IrOption = ImageResizeOption.None;
      }
      // The counter start is kept within 1..10,000,000 and the padding within
      // 0..RenamingMaxLeadingZeros. A start of 0 becomes 1, and 12 leading zeros become 10.
      bo.FileRenameOptions.FrCounterStartValue = Math.Max(1, Math.Min(10000000, bo.FileRenameOptions.FrCounterStartValue));
      bo.FileRenameOptions.FrCounterLeadingZeros = Math.Max(0, Math.Min(RenamingMaxLeadingZeros, bo.FileRenameOptions.FrCounterLeadingZeros));
      if (bo.FileRenameOptions.FrOption < 0 || bo.FileRenameOptions.FrOption > Enum.GetValues(typeof(FileRenamingOption)).Cast<FileRenamingOption>().Max()) {
        bo.FileRenameOptions.FrOption = FileRenamingOption.Counter;
      }
    }
  }
}
