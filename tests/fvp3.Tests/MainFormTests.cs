using System;
using System.IO;
using System.Linq;
using System.Reflection;
using fvp3;
using fvp3.Controls;
using fvp3.Forms;
using fvp3.Helper;
using fvp3_id;
using Xunit;

namespace fvp3.Tests
{
    public class MainFormTests
    {
        internal static void UseDefaults()
        {
            Globals.LocalSettings = SettingsHelper.GetDefaultLocalSettings();
            Globals.GlobalSettings = SettingsHelper.GetDefaultGlobalSettings();
            Globals.FvpFileIdUtil = new FileIdUtil("missing-defs.dat");
        }

        [Fact]
        public void MainForm_OpensItsHomeTab()
        {
            UseDefaults();
            using (var form = new MainForm())
            {
                // with no document open, closing one brings the home tab back
                form.HandleDocumentClosed(form, null);
                var view = (DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView)typeof(MainForm)
                    .GetField("tabbedView1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Assert.Single(view.Documents.ToArray(), d => d.Control is HomeControl);
            }
        }
    
        [Theory]
        [InlineData(".txt", typeof(RegisterToViewForm))]
        [InlineData(".zzz", typeof(UnknownFileForm))]
        public void ExpiredLicence_RoutesIdentifiedFilesToRegisterToView(string extension, Type expected)
        {
            UseDefaults();
            Globals.LicenseStateFvp = LicenseState.Expired;
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + extension);
            File.WriteAllText(path, "sample");
            using (var form = new MainForm())
            {
                form.DoOpenFile(path);
                Assert.Single(form.MdiChildren, c => c.GetType() == expected);
            }
            File.Delete(path);
        }
    }
}
