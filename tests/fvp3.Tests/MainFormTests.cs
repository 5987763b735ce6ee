/*
 * Tests of the main window: its home tab, opening a file passed by a later start of the program,
 * the file information shown for an unknown type, and routing when the licence has expired.
 * UseDefaults resets the shared global settings and file identifier, so each test starts from
 * defaults whatever earlier tests changed. Show then brings the window up with its start-up
 * dialogs cancelled. Private members the tests need are reached through reflection by name, so
 * renaming them breaks these tests.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Reflection;
using fvp3;
using fvp3.Controls;
using fvp3.Forms;
using fvp3.Helper;
using fvp3_id;
using Microsoft.VisualBasic.ApplicationServices;
using Xunit;

namespace fvp3.Tests
{
    public class MainFormTests
    {
        /// <summary>
        /// Called first by the tests here and in the other test classes. The identifier's
        /// definitions file does not exist, so it can identify by extension but not by content.
        /// </summary>
        internal static void UseDefaults()
        {
            Globals.LocalSettings = SettingsHelper.GetDefaultLocalSettings();
            Globals.GlobalSettings = SettingsHelper.GetDefaultGlobalSettings();
            Globals.FvpFileIdUtil = new FileIdUtil("missing-defs.dat");
        }

        /// <summary>
        /// Shows the window as the program does, closing the dialogs its start brings (the test host's arguments
        /// name no file); no automatic update check, which would call another test's feed.
        /// </summary>
        internal static void Show(MainForm form)
        {
            Globals.LocalSettings.AutoCheckUpdates = false;
            CommandTests.Answer(form.Show, f => System.Windows.Forms.DialogResult.Cancel);
        }

        [Fact]
        public void MainForm_OpensItsHomeTab()
        {
            UseDefaults();
            using (var form = new MainForm())
            {
                // with no document open, closing one brings the home tab back
                form.HandleDocumentClosed(form, null);
                // The tabbed view is a private field, read through reflection under the name
                // tabbedView1.
                var view = (DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView)typeof(MainForm)
                    .GetField("tabbedView1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                // Exactly one document may hold a HomeControl, so a second home tab would fail
                // this check.
                Assert.Single(view.Documents.ToArray(), d => d.Control is HomeControl);
            }
        }
    
        [Fact]
        public void CommandLine_OfALaterStart_OpensItsFileInTheRunningWindow()
        {
            UseDefaults();
            string path = RoutingTests.MakeFile(".zzz");
            using (var form = new MainForm())
            {
                // The controller gets the form through the base class's non-public MainForm
                // property. Its next-instance handler is then called directly with a command line
                // naming the program first and the file second.
                var controller = new Program.SingleInstanceController();
                typeof(WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(controller, form);
                typeof(WindowsFormsApplicationBase).GetMethod("OnStartupNextInstance", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(controller, new object[] { new StartupNextInstanceEventArgs(new ReadOnlyCollection<string>(new[] { "fvp3.exe", path }), true) });
                // A .zzz file has no known type, so it opens as the only MDI child: an
                // UnknownFileForm holding that path.
                Assert.Equal(path, Assert.IsType<UnknownFileForm>(Assert.Single(form.MdiChildren)).GetCurrentFilePath());
            }
        }

        [Fact]
        public void UnknownFile_ShowsItsNameSizeAndTypeInTheTab()
        {
            UseDefaults();
            using (var form = new MainForm())
            {
                Show(form);
                form.DoOpenFile(RoutingTests.MakeFile(".zzz"));
                // The info panel is looked up by name through all nested controls, and Single
                // fails if none or several match.
                var panel = Assert.IsType<UnknownFileForm>(CommandTests.View(form).ActiveDocument.Control).Controls.Find("FileInfoControl", true).Single();
                Assert.True(panel.Visible);
                string shown = CommandTests.AllText(panel);
                // MakeFile's default content, "hello text class C {}", is 21 characters written as
                // 21 bytes. The type is shown as the extension in capitals.
                foreach (string s in new[] { "sample.zzz", "21 bytes", "ZZZ" }) Assert.Contains(s, shown);
            }
        }

        [Theory]
        [InlineData(".txt", typeof(RegisterToViewForm))]
        [InlineData(".zzz", typeof(UnknownFileForm))]
        public void ExpiredLicence_RoutesIdentifiedFilesToRegisterToView(string extension, Type expected)
        {
            UseDefaults();
            // With an expired licence, an identified type goes to the register form, while an
            // unidentified type still opens in the unknown-file viewer.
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
