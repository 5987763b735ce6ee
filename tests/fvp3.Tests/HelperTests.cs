/*
 * Unit tests for helper code that runs without the main window: file-type detection, result-name
 * aliases, batch preset files, settings files, version comparison, package previews, the
 * inspector's hex dump and the module manager's licence check. Each test builds its own input and
 * asserts on the helper's return value, and several create temporary files that they delete at the
 * end. The settings test points the data folder elsewhere through an environment variable and
 * clears it again in a finally block, so later tests use the normal location.
 */
using System.IO;
using System.IO.Compression;
using fvp3.Data;
using fvp3.Data.Batch;
using fvp3.Forms;
using fvp3.Helper;
using fvp3.Update;
using fvp3_id;
using Xunit;

namespace fvp3.Tests
{
    public class HelperTests
    {
        [Theory]
        [InlineData("report.PDF", "pdf")]
        [InlineData("sheet.xlsx", "xlsx")]
        [InlineData("noext", "")]
        public void FileType_ComesFromExtension(string path, string extension)
        {
            // The definitions file named here does not exist, yet extension lookup still works.
            // The extension comes back lower-cased, so "PDF" gives "pdf", and a name with no dot
            // gives an empty string.
            Assert.Equal(extension, new FileIdUtil("missing.dat").IdentifyFileByExtension(path).Extension);
        }

        [Fact]
        public void ContentIdentification_NeedsDefinitions()
        {
            var util = new FileIdUtil("missing.dat");
            // Content identification needs the definitions loaded. Initialising from a missing
            // file throws FileNotFoundException, and identifying by content without a successful
            // initialise throws InvalidOperationException.
            Assert.Throws<FileNotFoundException>(() => util.InitializePE());
            Assert.Throws<System.InvalidOperationException>(() => util.IdentifyFile("x.pdf", 5));
        }

        [Fact]
        public void OlderResultName_MeansSuccess()
        {
            // True and OK are the same value, so callers using either name compare equal.
            Assert.Equal(FileOpenResult.True, FileOpenResult.OK);
        }

        [Fact]
        public void BatchPreset_RoundTripsAndIsValidated()
        {
            // Default presets start with no source category selected.
            var bo = BatchOptionsHelper.GetDefaultBatchOptions();
            Assert.Equal((int)FileTypeCategory.NoneSelected, bo.ConvertFromCategory);
            // 500 is outside the accepted range. Saving writes it anyway, and the load below is
            // what rejects it.
            bo.ImageOptions.JpegQuality = 500;
            string path = Path.GetTempFileName();
            BatchOptionsHelper.SaveOptions(bo, path);

            BatchOptions loaded;
            // LoadOptions reports failure in the first tuple item but still fills the out value,
            // with the quality back at 100.
            Assert.False(BatchOptionsHelper.LoadOptions(path, out loaded).Item1);
            Assert.Equal(100, loaded.ImageOptions.JpegQuality);
            File.Delete(path);
        }

        [Fact]
        public void EmptySettingsFiles_StartFromDefaults()
        {
            string data = BatchTests.NewFolder();
            // Pointing XDG_DATA_HOME at a fresh folder keeps these settings files apart from real
            // ones and lets the test find them by the prefs.dat suffix.
            System.Environment.SetEnvironmentVariable("XDG_DATA_HOME", data);
            try
            {
                // the first start writes both files; here they are found empty at the next start
                SettingsHelper.LoadLocalSettings();
                SettingsHelper.LoadGlobalSettings();
                string[] files = Directory.GetFiles(data, "*prefs.dat", SearchOption.AllDirectories);
                Assert.Equal(2, files.Length);
                // Emptying each file makes the next load fall back to defaults: width 1024, the
                // welcome screen flagged as shown, and single-window mode on.
                foreach (string file in files) File.WriteAllText(file, "");

                var local = SettingsHelper.LoadLocalSettings();
                Assert.Equal(1024, local.WindowWidth);
                Assert.True(local.HasShownWelcomeScreen);
                Assert.True(SettingsHelper.LoadGlobalSettings().SingleWindowMode);
            }
            finally
            {
                // Clearing the variable restores the default data location even if an assertion
                // above failed.
                System.Environment.SetEnvironmentVariable("XDG_DATA_HOME", null);
            }
        }

        [Theory]
        [InlineData("3.2.1", "3.2.0", true)]
        [InlineData("3.2.0", "3.2.0", false)]
        [InlineData("junk", "3.2.0", false)]
        public void VersionComparison(string candidate, string current, bool newer)
        {
            // Only a strictly higher version counts as newer; an equal version and an unparsable
            // candidate both give false.
            Assert.Equal(newer, UpdateHelper.IsVersionNewer(candidate, current));
        }

        [Fact]
        public void QuickLookPreview_FoundInPackage()
        {
            string path = Path.GetTempFileName();
            using (var zip = ZipFile.Open(path, ZipArchiveMode.Update))
            {
                // The entry holds no bytes, so the Jpeg result rests only on its path inside the
                // package.
                zip.CreateEntry("QuickLook/Thumbnail.jpg");
            }
            Assert.Equal(QuickLookType.Jpeg, AppleQuickLookHelper.GetQuickLookType(path));
            File.Delete(path);
        }

        [Fact]
        public void HexDump_ShowsOffsetsBytesAndText()
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "%PDF-1.4");
            // Each line starts with an eight-digit hex offset and two spaces, then the bytes in
            // hex. The same output also carries the bytes as text, which the next assert checks.
            Assert.StartsWith("00000000  25 50 44 46 2D 31 2E 34", InspectForm.HexDump(path));
            Assert.Contains("%PDF-1.4", InspectForm.HexDump(path));
            File.Delete(path);
        }

        [Fact]
        public void HydraModuleManager_RefusesWithoutLicence()
        {
            // Constructing the module manager without a licence throws LicenseException.
            Assert.Throws<System.ComponentModel.LicenseException>(() => new BranoMex.Hydra.ModuleManager());
        }
    }
}
