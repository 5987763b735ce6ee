using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using fvp3.Forms;
using fvp3.Helper;
using fvp3.Update;
using Xunit;

namespace fvp3.Tests
{
    public class CommandTests
    {
        private static string AllText(Control c)
        {
            return c.Text + " " + string.Join(" ", c.Controls.Cast<Control>().Select(AllText));
        }

        /// <summary>
        /// Runs the action and answers each modal dialog it opens (null: leave it to close itself);
        /// a dialog still open after ten seconds is cancelled, so no test blocks. Returns each
        /// dialog's type and text as first shown.
        /// </summary>
        internal static List<string> Answer(Action run, Func<Form, DialogResult?> answer)
        {
            var seen = new List<string>();
            var known = new HashSet<Form>();
            int ticks = 0;
            using (var timer = new System.Windows.Forms.Timer { Interval = 50 })
            {
                timer.Tick += (s, e) =>
                {
                    ticks++;
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    {
                        if (known.Add(f)) seen.Add(f.GetType().Name + ": " + AllText(f));
                        DialogResult? r = answer(f);
                        if (r != null) f.DialogResult = r.Value;
                        else if (ticks > 200) f.DialogResult = DialogResult.Cancel;
                    }
                };
                timer.Start();
                run();
            }
            return seen;
        }

        internal static List<string> Click(MainForm form, string item, Func<Form, DialogResult?> answer)
        {
            var barItem = (DevExpress.XtraBars.BarItem)typeof(MainForm).GetField(item, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            return Answer(() => barItem.PerformClick(), answer);
        }

        /// <summary>A stand-in web server on this machine answering each request with the body for its path.</summary>
        internal static string Serve(int requests, Func<string, byte[]> body)
        {
            var listener = new HttpListener();
            string prefix = "http://127.0.0.1:" + new Random().Next(20000, 40000) + "/";
            listener.Prefixes.Add(prefix);
            listener.Start();
            new Thread(() =>
            {
                for (int i = 0; i < requests; i++)
                {
                    var ctx = listener.GetContext();
                    byte[] b = body(ctx.Request.Url.AbsolutePath);
                    ctx.Response.OutputStream.Write(b, 0, b.Length);
                    ctx.Response.Close();
                }
                listener.Stop();
            }) { IsBackground = true }.Start();
            return prefix;
        }

        [Fact]
        public void FileInfo_ShownToggledAndExported()
        {
            MainFormTests.UseDefaults();
            string path = RoutingTests.MakeFile(".zzz");
            using (var viewer = new UnknownFileForm())
            {
                viewer.OpenFile(path, Data.FileType.unknown);
                viewer.Show();
                var panel = viewer.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>()).OfType<Controls.FileInfoControl>().Single();
                Assert.False(panel.Visible);
                viewer.ToggleFileInfoView();
                Assert.True(panel.Visible);

                string export = Path.GetTempFileName();
                FileInfoHelper.WriteFileInfo(viewer.GetFileInfo(), export);
                string text = File.ReadAllText(export);
                Assert.Contains("Name: sample.zzz", text);
                Assert.Contains("Size: 21 bytes", text);
            }
        }

        [Fact]
        public void Inspect_OpensTheHexView()
        {
            MainFormTests.UseDefaults();
            string path = RoutingTests.MakeFile(".zzz");
            using (var form = new MainForm())
            {
                var seen = Answer(() => form.ShowInspector(path), f => DialogResult.OK);
                Assert.Contains(seen, s => s.StartsWith("InspectForm") && s.Contains("68 65 6C 6C 6F"));
            }
        }

        [Theory]
        [InlineData("helpAboutBarButtonItem", "AboutForm", null)]
        [InlineData("helpSupportedTypesBarButtonItem", "FileTypesForm", "Spreadsheet: csv, xls")]
        public void HelpMenu_ShowsItsDialog(string item, string dialog, string text)
        {
            text = text ?? Util.AppUtils.GetAppVersion();
            MainFormTests.UseDefaults();
            using (var form = new MainForm())
            {
                var seen = Click(form, item, f => DialogResult.OK);
                Assert.Contains(seen, s => s.StartsWith(dialog) && s.Contains(text));
            }
        }

        [Fact]
        public void Preferences_SaveTheUsersChoice()
        {
            MainFormTests.UseDefaults();
            bool before = Globals.LocalSettings.AutoCheckUpdates;
            using (var form = new MainForm())
            {
                Click(form, "preferencesBarButtonItem", f =>
                {
                    var box = f.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>()).OfType<CheckBox>().Single(c => c.Text == Resources.strings.HelpCheckForUpdates);
                    box.Checked = !before;
                    return DialogResult.OK;
                });
            }
            Assert.Equal(!before, Globals.LocalSettings.AutoCheckUpdates);
        }

        [Fact]
        public void CheckForUpdates_DownloadsTheNewerVersion()
        {
            MainFormTests.UseDefaults();
            Globals.LicenseStateFvp = LicenseState.Trial;
            string server = null;
            server = Serve(2, p => Encoding.UTF8.GetBytes(p.EndsWith("feed")
                ? "{\"version\":\"99.0\",\"url\":\"" + server + "setup.exe\",\"notes\":\"many fixes\"}" : "MZ installer"));
            Properties.Settings.Default["UpdateFeedUrl"] = server + "feed";
            try
            {
                using (var form = new MainForm())
                {
                    var seen = Click(form, "helpCheckForUpdatesBarButtonItem", f => f is UpdateDetailsForm ? DialogResult.Yes
                        : f is DownloadUpdateForm || f.GetType().Name == "LoadTaskForm" ? (DialogResult?)null : DialogResult.OK);
                    Assert.Contains(seen, s => s.StartsWith("UpdateDetailsForm") && s.Contains("many fixes"));
                    // the download form closes itself once the file is saved; the flow then stops at the missing updater
                    Assert.Contains(seen, s => s.StartsWith("OkHelpDialog"));
                }
                string installer = DownloadUpdateForm.getInstallerFinalLocation(new UpdateData { version = "99.0" });
                Assert.Equal("MZ installer", File.ReadAllText(installer));
                File.Delete(installer);
            }
            finally
            {
                Globals.LicenseStateFvp = LicenseState.Expired;
            }
        }

        [Fact]
        public void MajorUpgrade_IsOfferedFromTheHelpMenu()
        {
            MainFormTests.UseDefaults();
            Globals.LocalSettings.ShowMajorVersionUpgrade = false;
            using (var form = new MainForm())
            {
                form.UpdateCheckComplete(new UpdateData { version = "0.1", new_version = true, new_help_menu = "Version 4 is out" });
                var seen = Click(form, "helpUpgradeMajorVersion", f => DialogResult.Cancel);
                Assert.Contains(seen, s => s.StartsWith("UpgradeForm") && s.Contains("Version 4 is out"));
            }
        }

        [Fact]
        public void Register_RefusingLicenceServer_LeavesTheStateAsItWas()
        {
            MainFormTests.UseDefaults();
            Properties.Settings.Default["LicenseServerUrl"] = Serve(1, p => Encoding.UTF8.GetBytes("{\"ret\":31,\"c\":\"refused\"}")) + "rd/";
            bool errorShown = false, clicked = false;
            using (var form = new MainForm())
            {
                var seen = Click(form, "upgradeBarButtonItem", f =>
                {
                    if (!(f is Lic.RegisterForm))
                    {
                        errorShown = true;
                        return DialogResult.OK;
                    }
                    if (clicked) return errorShown ? DialogResult.Cancel : (DialogResult?)null;
                    clicked = true;
                    ((Control)typeof(Lic.RegisterForm).GetField("textEdit1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).Text = "ABCDE-FGHIJ-KLMNO-PQRST-UVWXY";
                    ((Button)typeof(Lic.RegisterForm).GetField("registerButton", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).PerformClick();
                    return null;
                });
                Assert.True(errorShown);
                Assert.Contains(seen, s => s.StartsWith("MessageBoxForm") && s.Contains(Resources.strings.RegLicErrorTitle));
            }
            Assert.Equal(LicenseState.Expired, Globals.LicenseStateFvp);
        }
    }
}
