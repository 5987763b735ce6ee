/*
 * Drives the plugin's dialogs from start to finish. In each dialog test a background task waits
 * for the dialog's static form to appear, optionally edits it and clicks a button on the dialog's
 * own thread, while the test thread blocks in the DotNetForm call that shows the dialog and then
 * checks the string it returns. Fields in those strings are joined by "!br!" or by commas. The
 * export and user-info tests point the plugin path at a fresh temporary folder, so files from
 * earlier runs cannot satisfy them.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using FormModeler_Dotnet;
using FormModeler_Dotnet.Control.Common;
using Xunit;

public class DotNetFormTests
{
    // Waits on another thread for the dialog to show, then (after an optional edit) clicks one of its buttons, if one is named, on the dialog's own thread.
    static Task<Form> ClickWhenShown(Func<Form> find, string button, Action<Form> edit = null)
    {
        // The watcher has to run off the test thread, because the test thread stays blocked inside
        // the modal Show call until a button closes the dialog.
        return Task.Run(() =>
        {
            Form f = null;
            // Polls at most 200 times at 50 ms, about 10 s. A handle and visibility are both
            // required so that Invoke below has a live window thread to marshal onto.
            for (int i = 0; i < 200 && !((f = find()) != null && f.IsHandleCreated && f.Visible); i++) Thread.Sleep(50);
            // A further 200 ms passes after the dialog becomes visible before it is touched.
            Thread.Sleep(200);
            // The edit and the click run through Invoke on the thread that owns the dialog.
            // Controls.Find searches nested containers, and the first match is the button clicked.
            f.Invoke((Action)(() => { edit?.Invoke(f); if (button != null) ((Button)f.Controls.Find(button, true)[0]).PerformClick(); }));
            return f;
        });
    }

    /// <summary>
    /// Looks up an open form by its Name and returns null when none is open; used for the export
    /// form, which stays open after ShowExcelForm returns.
    /// </summary>
    static Form Open(string name) => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == name);

    [Fact]
    public void SettingForm_Ok_ReturnsAndSavesSettings()
    {
        // A random value from 100 to 999 means the first returned field can only match if the
        // typed text, not a stored default, was read back.
        string length = new Random().Next(100, 1000).ToString();
        ClickWhenShown(() => SettingForm.form, "Ok_btn", f => f.Controls.Find("te_maxflattie", true)[0].Text = length);
        string result = DotNetForm.ShowSettingForm(0);
        // Three numeric fields are separated by "!br!", with the edited length first. The saved
        // settings must start with exactly these three fields and go on with more.
        Assert.Matches("^" + length + @"!br!\d+!br!\d+$", result);
        Assert.StartsWith(result + "!br!", DotNetForm.GetSettings());
    }

    /// <summary>
    /// Xlib entry points, called directly so the dialog's window can be given keyboard focus
    /// without a window manager.
    /// </summary>
    [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(IntPtr name);
    [DllImport("libX11.so.6")] static extern int XSetInputFocus(IntPtr display, IntPtr window, int revertTo, IntPtr time);
    [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr display);

    [Fact]
    public void SettingForm_Enter_ReturnsSameFieldsAsOk()
    {
        // Xvfb has no window manager: the dialog gets the X input focus, as a click would give it, before Enter is pressed.
        ClickWhenShown(() => SettingForm.form, null, f =>
        {
            IntPtr d = XOpenDisplay(IntPtr.Zero);
            XSetInputFocus(d, f.Handle, 1, IntPtr.Zero);
            XCloseDisplay(d);
            // SendWait delivers Enter to the focused dialog and waits until it is processed. No
            // button name is passed, so only the key can close the dialog.
            SendKeys.SendWait("{ENTER}");
        });
        Assert.Matches(@"^\d+!br!\d+!br!\d+$", DotNetForm.ShowSettingForm(0));
    }

    [Fact]
    public void SettingForm_Trial_LocksDefaults()
    {
        // The task is kept so the dialog can be inspected after it has closed.
        var shown = ClickWhenShown(() => SettingForm.form, "Ok_btn");
        Assert.EndsWith("!br!8!br!2", DotNetForm.ShowSettingForm(1));
        // Result waits for the watcher task and yields the closed dialog, whose width combo must
        // have been disabled in this mode.
        Assert.False(shown.Result.Controls.Find("cb_eurosize_width", true)[0].Enabled);
    }

    [Fact]
    public void EuroSelect_Ok_ReturnsSize()
    {
        ClickWhenShown(() => EUROSelectForm.form, "OK_btn");
        Assert.Equal("W600*H1200", DotNetForm.ShowEUROSelectForm());
    }

    [Fact]
    public void PatternSetting_Cancel_ReturnsNull()
    {
        ClickWhenShown(() => PatternSettingForm.form, "Cancel_btn");
        // Cancel yields the four-character string "null", not a null reference.
        Assert.Equal("null", DotNetForm.ShowPatternSettingForm());
    }

    [Fact]
    public void EditCorner_Next_ReturnsSize()
    {
        ClickWhenShown(() => EditCorner.form, "Ignore_btn");
        // The Ignore button answers "cornernext" followed by the size that was passed in, while
        // Abort in the next test answers "pointselect" with no size.
        Assert.Equal("cornernext,100", DotNetForm.ShowEditCorner(0, "100"));
    }

    [Fact]
    public void EditCorner_PointSelect_ReturnsNoSize()
    {
        ClickWhenShown(() => EditCorner.form, "Abort_btn");
        Assert.Equal("pointselect", DotNetForm.ShowEditCorner(1, "100"));
    }

    [Fact]
    public void EditFormwork_Ok_ReturnsSize()
    {
        ClickWhenShown(() => EditFormwork.form, "OK_btn");
        Assert.Equal("formworkedit,600", DotNetForm.ShowEditFormwork(0, "600"));
    }

    [Fact]
    public void ExcelForm_ShowsJsonAndExportsCsv()
    {
        // The folder name carries a new GUID, so an ExportData.csv left from another run cannot
        // satisfy the check.
        string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "fmexport" + Guid.NewGuid().ToString("N"))).FullName;
        DotNetForm.SetPluginPath(dir);
        // The nested JSON is shown in a non-modal form, and this call returns while that form
        // stays open.
        DotNetForm.ShowExcelForm("{\"EURO\":{\"1200\":{\"W600*H1200\":4}}}");
        ClickWhenShown(() => Open("ExportDataForm"), "Export_btn");
        string csv = Path.Combine(dir, "ExportData.csv");
        // The export is polled for up to 10 s, because the click runs on the form's thread.
        for (int i = 0; i < 200 && !File.Exists(csv); i++) Thread.Sleep(50);
        // Closing goes through Invoke so it happens on the thread that owns the form.
        Open("ExportDataForm").Invoke((Action)(() => Open("ExportDataForm").Close()));
        // Nested keys are flattened with dots into one quoted column, followed by the leaf value
        // 4.
        Assert.Equal("\"EURO.1200.W600*H1200\",4", File.ReadAllText(csv).Trim());
    }

    [Fact]
    public void Loading_ShowsProgressAndContext()
    {
        DotNetForm.ShowLoading();
        DotNetForm.SetMaximum(10);
        // Sets the progress bar to 3 of the maximum 10 and the label text to "step" on the splash
        // form opened by ShowLoading.
        DotNetForm.StateLoading(3, "step");
        var splash = Application.OpenForms.OfType<SplashScreen1>().First();
        Assert.Equal(3, splash.Controls.OfType<ProgressBar>().First().Value);
        Assert.Equal("step", splash.Controls.OfType<Label>().First().Text);
        // Switching to the second loading window closes the splash, leaving exactly one
        // LoadingForm until HideLoading2.
        DotNetForm.ShowLoading2();
        Assert.Empty(Application.OpenForms.OfType<SplashScreen1>());
        Assert.Single(Application.OpenForms.OfType<LoadingForm>());
        DotNetForm.HideLoading2();
    }

    [Fact]
    public void UserInfo_SavedEncryptedAndReadBack()
    {
        string dir = Path.Combine(Path.GetTempPath(), "fmuser" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(dir, "dll"));
        DotNetForm.SetPluginPath(dir);
        // Before anything is saved, the empty folder gives null.
        Assert.Null(DotNetForm.GetUserInfo());
        string info = "user!br!" + DotNetForm.GetDeviceKey();
        DotNetForm.SaveUserInfo(info);
        // The plain name must not appear in dll/dllinfo.txt, while GetUserInfo must still return
        // the exact text saved, device key included.
        Assert.DoesNotContain("user", File.ReadAllText(Path.Combine(dir, "dll", "dllinfo.txt")));
        Assert.Equal(info, DotNetForm.GetUserInfo());
    }
}
