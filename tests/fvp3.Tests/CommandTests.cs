/*
 * Drives MainForm commands the way a user would: each DevExpress bar item is read from its private
 * field by reflection and clicked. Answer pumps a WinForms timer that records and answers every
 * modal dialog the click opens. Serve runs a short-lived local HttpListener that plays the update
 * feed and the licence server, and its prefix is written into the application settings. Assertions
 * read the recorded dialog texts, the form's tabs and MDI children, global settings, and files
 * left on disk. Helpers from MainFormTests, RoutingTests and BatchTests set defaults, show the
 * form and create sample files.
 */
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
        /// <summary>
        /// Joins the Text of a control and all its descendants, depth first and separated by
        /// spaces, so one Contains can search a whole dialog.
        /// </summary>
        internal static string AllText(Control c)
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
            // Mono posts WinForms completions (BackgroundWorker) to the thread that made its first control; xunit runs tests on several threads
            var invoker = new Control();
            // Creating the handle ties this control to the current test thread.
            invoker.CreateControl();
            // The ?. skips the assignment when the runtime has no such field.
            typeof(WindowsFormsSynchronizationContext).GetField("invoke_control", BindingFlags.NonPublic | BindingFlags.Static)?.SetValue(null, invoker);
            var seen = new List<string>();
            var known = new HashSet<Form>();
            // Counts 50 ms ticks since Answer started, so 200 ticks is about ten seconds.
            int ticks = 0;
            // A Windows Forms timer ticks only while this thread pumps messages, as a modal
            // ShowDialog inside run() does.
            using (var timer = new System.Windows.Forms.Timer { Interval = 50 })
            {
                timer.Tick += (s, e) =>
                {
                    ticks++;
                    // ToList takes a snapshot because setting DialogResult closes forms and
                    // changes OpenForms.
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    {
                        // Text is recorded only the first time a form is seen, before the answer
                        // callback edits it.
                        if (known.Add(f)) seen.Add(f.GetType().Name + ": " + AllText(f));
                        DialogResult? r = answer(f);
                        // Setting DialogResult closes a modal form. The ten-second limit counts
                        // from the start of Answer, not from when that dialog opened.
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
            // The item is found by its private field name, which must match MainForm's field
            // exactly.
            var barItem = (DevExpress.XtraBars.BarItem)typeof(MainForm).GetField(item, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            return Answer(() => barItem.PerformClick(), answer);
        }

        /// <summary>A stand-in web server on this machine answering each request with the body for its path.</summary>
        internal static string Serve(int requests, Func<string, byte[]> body)
        {
            var listener = new HttpListener();
            // Random port from 20000 to 39999, with http and a trailing slash as HttpListener
            // requires.
            string prefix = "http://127.0.0.1:" + new Random().Next(20000, 40000) + "/";
            listener.Prefixes.Add(prefix);
            listener.Start();
            new Thread(() =>
            {
                // Handles exactly requests requests on a background thread, then stops; each reply
                // has the default status and the bytes body returns for the path.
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

        internal static DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView View(MainForm form)
        {
            // The tab view is read from MainForm's private tabbedView1 field.
            return (DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView)typeof(MainForm).GetField("tabbedView1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        [Fact]
        public void FileInfo_ShownToggledAndExportedFromTheActiveTab()
        {
            MainFormTests.UseDefaults();
            string path = RoutingTests.MakeFile(".zzz"), export = Path.Combine(BatchTests.NewFolder(), "info.txt");
            using (var form = new MainForm())
            {
                MainFormTests.Show(form);
                form.DoOpenFile(path);
                // A .zzz file must open in UnknownFileForm as the active tab.
                var viewer = Assert.IsType<UnknownFileForm>(View(form).ActiveDocument.Control);
                // The info panel sits two levels below the viewer.
                var panel = viewer.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>()).OfType<Controls.FileInfoControl>().Single();
                bool before = panel.Visible;
                // The info button flips the panel's visibility whatever its start state.
                Click(form, "homeTabFileInfoButton", f => DialogResult.OK);
                Assert.NotEqual(before, panel.Visible);

                // typed makes the path entry happen once. Returning null leaves the dialog to
                // close after AcceptButton, or to be cancelled after ten seconds.
                bool typed = false;
                var seen = Click(form, "exportFileInfoButton", f =>
                {
                    // the save dialog suggests the file's name; the path is typed over it once
                    if (!typed)
                    {
                        typed = true;
                        f.Controls.OfType<ComboBox>().Single(c => c.Text == "sample.zzz.txt").Text = export;
                        f.AcceptButton.PerformClick();
                    }
                    return null;
                });
                // The dialog's first recorded text must include the suggested name.
                Assert.Contains(seen, s => s.Contains("sample.zzz.txt"));
            }
            string text = File.ReadAllText(export);
            Assert.Contains("Name: sample.zzz", text);
            Assert.Contains("Size: 21 bytes", text);
        }

        [Fact]
        public void Inspect_OpensTheHexViewOfTheActiveTab()
        {
            MainFormTests.UseDefaults();
            using (var form = new MainForm())
            {
                MainFormTests.Show(form);
                form.DoOpenFile(RoutingTests.MakeFile(".zzz"));
                var seen = Click(form, "homeTabInspectButton", f => DialogResult.OK);
                // The hex text must appear in the InspectForm dialog.
                Assert.Contains(seen, s => s.StartsWith("InspectForm") && s.Contains("68 65 6C 6C 6F"));
            }
        }

        [Fact]
        public void CloseAndCloseAll_CloseTheTabsAndBringBackTheHomeTab()
        {
            MainFormTests.UseDefaults();
            using (var form = new MainForm())
            {
                MainFormTests.Show(form);
                form.DoOpenFile(RoutingTests.MakeFile(".zzz"));
                form.DoOpenFile(RoutingTests.MakeFile(".yyy"));
                form.DoOpenFile(RoutingTests.MakeFile(".xxx"));
                // Closing removes the active tab, the last opened of three, leaving two children
                // with the last of them active.
                Click(form, "closeBarButton", f => DialogResult.OK);
                Assert.Equal(2, form.MdiChildren.Length);
                Assert.Same(form.MdiChildren.Last(), View(form).ActiveDocument.Control);
                Click(form, "closeAllDocumentsItem", f => DialogResult.OK);
                Assert.Empty(form.MdiChildren);
                // After closing all, exactly one document remains, holding HomeControl.
                Assert.IsType<Controls.HomeControl>(Assert.Single(View(form).Documents).Control);
            }
        }

        [Fact]
        public void NewWindow_StartsTheProgramAgain()
        {
            MainFormTests.UseDefaults();
            Globals.GlobalSettings.SingleWindowMode = false;
            string data = BatchTests.NewFolder(), exe = typeof(MainForm).Assembly.Location;
            // the new program keeps its settings in this folder; it stops at the licence check, and is ended here
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", data);
            try
            {
                using (var form = new MainForm()) Click(form, "newWindowBarButtonItem", f => DialogResult.OK);
                // Waits up to 300 × 100 ms = 30 seconds for lprefs.dat to appear anywhere under
                // the data folder.
                for (int i = 0; i < 300 && !Directory.EnumerateFiles(data, "lprefs.dat", SearchOption.AllDirectories).Any(); i++) Thread.Sleep(100);
                Assert.NotEmpty(Directory.EnumerateFiles(data, "lprefs.dat", SearchOption.AllDirectories));
            }
            finally
            {
                // The finally block clears the variable and ends every process whose /proc cmdline
                // contains the assembly path; processes that vanish or cannot be read are skipped
                // by the catch.
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", null);
                foreach (var p in System.Diagnostics.Process.GetProcesses())
                {
                    try { if (File.ReadAllText("/proc/" + p.Id + "/cmdline").Contains(exe)) p.Kill(); } catch (Exception) { }
                }
            }
        }

        [Theory]
        [InlineData("helpAboutBarButtonItem", "AboutForm", null)]
        [InlineData("helpSupportedTypesBarButtonItem", "FileTypesForm", "Spreadsheet: csv, xls")]
        public void HelpMenu_ShowsItsDialog(string item, string dialog, string text)
        {
            // A null text means the dialog must show the application version.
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
                    // The check box is found by its resource text two levels down and flipped, so
                    // the change can be seen from either start value.
                    var box = f.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>()).OfType<CheckBox>().Single(c => c.Text == Resources.strings.HelpCheckForUpdates);
                    box.Checked = !before;
                    return DialogResult.OK;
                });
            }
            // The choice must be stored in LocalSettings once the dialog closes with OK.
            Assert.Equal(!before, Globals.LocalSettings.AutoCheckUpdates);
        }

        [Fact]
        public void CheckForUpdates_DownloadsTheNewerVersion()
        {
            MainFormTests.UseDefaults();
            Globals.LicenseStateFvp = LicenseState.Trial;
            // server starts as null so the lambda can capture it; the lambda runs only on
            // requests, which come after server holds the prefix.
            string server = null;
            // Two requests are expected: a path ending in feed gets JSON for version 99.0 whose
            // url points to setup.exe on the same server, and any other path gets the installer
            // bytes.
            server = Serve(2, p => Encoding.UTF8.GetBytes(p.EndsWith("feed")
                ? "{\"version\":\"99.0\",\"url\":\"" + server + "setup.exe\",\"notes\":\"many fixes\"}" : "MZ installer"));
            Properties.Settings.Default["UpdateFeedUrl"] = server + "feed";
            try
            {
                using (var form = new MainForm())
                {
                    // The details dialog is accepted with Yes; the download and load-task forms
                    // are left to close themselves, and any other dialog gets OK.
                    var seen = Click(form, "helpCheckForUpdatesBarButtonItem", f => f is UpdateDetailsForm ? DialogResult.Yes
                        : f is DownloadUpdateForm || f.GetType().Name == "LoadTaskForm" ? (DialogResult?)null : DialogResult.OK);
                    Assert.Contains(seen, s => s.StartsWith("UpdateDetailsForm") && s.Contains("many fixes"));
                    // the download form closes itself once the file is saved; the flow then stops at the missing updater
                    Assert.Contains(seen, s => s.StartsWith("OkHelpDialog"));
                }
                // The installer's location is derived from the version alone, so it can be read
                // and deleted after the form is gone.
                string installer = DownloadUpdateForm.getInstallerFinalLocation(new UpdateData { version = "99.0" });
                Assert.Equal("MZ installer", File.ReadAllText(installer));
                File.Delete(installer);
            }
            finally
            {
                // Whatever the outcome, the licence state is set to Expired afterwards.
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
                // An update result is fed in directly, without a request, so that the help menu
                // can offer the upgrade with the given text.
                form.UpdateCheckComplete(new UpdateData { version = "0.1", new_version = true, new_help_menu = "Version 4 is out" });
                var seen = Click(form, "helpUpgradeMajorVersion", f => DialogResult.Cancel);
                Assert.Contains(seen, s => s.StartsWith("UpgradeForm") && s.Contains("Version 4 is out"));
            }
        }

        [Fact]
        public void Register_RefusingLicenceServer_LeavesTheStateAsItWas()
        {
            MainFormTests.UseDefaults();
            // A single request is answered with ret 31 and the text "refused"; "rd/" is appended
            // to the prefix as the licence server URL.
            Properties.Settings.Default["LicenseServerUrl"] = Serve(1, p => Encoding.UTF8.GetBytes("{\"ret\":31,\"c\":\"refused\"}")) + "rd/";
            bool errorShown = false, clicked = false;
            using (var form = new MainForm())
            {
                // Any dialog other than RegisterForm is taken as the error and acknowledged with
                // OK. On RegisterForm's first tick a key is typed and register is clicked; later
                // ticks leave it open until the error has been seen, then cancel it.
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
            // A refused registration must leave the licence state at Expired.
            Assert.Equal(LicenseState.Expired, Globals.LicenseStateFvp);
        }
    }
}
