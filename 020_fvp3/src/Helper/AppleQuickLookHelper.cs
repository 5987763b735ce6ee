/*
 * Finds and extracts the QuickLook preview stored inside a document package, which is opened as an
 * archive through the 7-Zip wrapper. GetQuickLookType scans the entries to decide which preview
 * exists. WriteQuickLookPreviewFile takes that result and extracts the matching entry to disk.
 * Archive and extraction errors are swallowed and become a None result or false.
 */
using SevenZipLib;
using SevenZipExtractor;
using System.IO;
using fvp3.Util;

namespace fvp3.Helper {
  public class AppleQuickLookHelper {
    public static QuickLookType GetQuickLookType(string filePath) {
      SevenZipArchive archive = null;
      QuickLookType qlt = QuickLookType.None;
      try {
        archive = new SevenZipArchive(filePath);
        foreach (ArchiveEntry entry in archive) {
          if (entry.FileName.Contains(@"QuickLook\Preview.pdf")) {
            qlt = QuickLookType.Pdf;
            // A PDF preview ends the scan at once, but a thumbnail match keeps scanning so that a
            // later PDF entry can still replace it.
            break;
	        } else if (entry.FileName.Contains(@"QuickLook\Thumbnail.jpg")) {
            qlt = QuickLookType.Jpeg;
          }
        }
      } catch (System.Exception) {
      } finally {
        try {
          archive.Dispose();
        } catch (System.Exception) {
        }
      }
      return qlt;
    }

    public static bool WriteQuickLookPreviewFile(QuickLookType quickLookType, string inputPath, string outputPath) {
      SevenZipArchive archive = null;
      bool error = false;
      try {
        archive = new SevenZipArchive(inputPath);
        foreach (ArchiveEntry entry in archive) {
          if ((quickLookType.Equals(QuickLookType.Pdf) && entry.FileName.Contains(@"QuickLook\Preview.pdf"))
            || (quickLookType.Equals(QuickLookType.Jpeg) && entry.FileName.Contains(@"QuickLook\Thumbnail.jpg"))) {
            // Append mode adds the extracted bytes to the end of any file already at outputPath
            // instead of replacing it.
            using (FileStream fs = new FileStream(outputPath, FileMode.Append)) {
              try {
                entry.Extract(fs);
              } catch (System.Exception) {
                error = true;
              }
            }
            break;
          }
        }
      } catch (System.Exception) {
        error = true;
      } finally {
        try {
          archive.Dispose();
        } catch (System.Exception) {
        }
      }
      // Success needs both no caught error and an existing output file, so when no entry matches
      // and nothing was at outputPath the result is false.
      if (error || !FileUtils.FileExists(outputPath)) {
          return false;
      }
      return true;
    }
  }
}
