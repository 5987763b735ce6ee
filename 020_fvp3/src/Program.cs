/*
 * Starts the desktop viewer. Main first sets up Globals.LocalSettings and Globals.GlobalSettings:
 * it loads them from the local settings file, or on first run it builds them from defaults plus
 * the upgraded .NET application settings and saves them. It then applies the chosen culture,
 * configures DevExpress and WinForms rendering, loads the themed icon, and starts either a
 * single-instance controller or a plain message loop. Both paths build the main form through
 * doLoading, which shows the splash screen, registers the custom skin assembly and runs
 * doLicensing synchronously. doLoading returns null when startup must stop. doLicensing records
 * the outcome in Globals.LicenseStateFvp before any form is created.
 */
using DevExpress.LookAndFeel;
using DevExpress.Skins;
using DevExpress.UserSkins;
using DevExpress.XtraEditors;
using DevExpress.XtraSplashScreen;
using fvp3.Forms;
using fvp3.Helper;
using fvp3.Lic;
using fvp3.Misc;
using fvp3.Properties;
using fvp3_id;
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace fvp3
{
    static class Program
    {
        #region Entry Point

        /// <summary>
        /// Windows Forms and the DevExpress dialogs need a single-threaded apartment on the UI
        /// thread, so this attribute must stay on Main.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // load settings ... after this, we should be able to write settings without worrying if the file exists
            if (!SettingsHelper.LocalSettingsFileExists())
            {
                // .NET settings must be upgraded before we transfer them over
                try
                {
                    // SettingsUpgradeRequired32 works as a one-shot flag: while it is true,
                    // Upgrade copies values from a previous version's user settings, then the flag
                    // is cleared and saved so the copy happens only once.
                    if (Settings.Default.SettingsUpgradeRequired32)
                    {
                        Settings.Default.Upgrade();
                        Settings.Default.SettingsUpgradeRequired32 = false;
                        Settings.Default.Save();
                    }
                }
                catch (Exception)
                {
                    // ignored - this really shouldn't happen ... but just in case ...
                }

                // The second settings class has its own flag and its own try block, so a failure
                // in the first upgrade does not stop this one or the transfer below.
                try
                {
                    if (Global.Default.SettingsUpgradeRequired32)
                    {
                        Global.Default.Upgrade();
                        Global.Default.SettingsUpgradeRequired32 = false;
                        Global.Default.Save();
                    }
                }
                catch (Exception)
                {
                    // ignored - this really shouldn't happen ... but just in case ...
                }

                // Starts from the defaults and lets TransferGlobalDotNetSettings fill them from
                // the .NET settings store, so the upgrade above must run first. Saving at once
                // gives the global settings a file on disk.
                Globals.GlobalSettings = SettingsHelper.GetDefaultGlobalSettings();
                Globals.GlobalSettings = SettingsHelper.TransferGlobalDotNetSettings(Globals.GlobalSettings);
                SettingsHelper.SaveGlobalSettings(Globals.GlobalSettings);

                // Only the local settings file is tested at the top, so whenever it is missing the
                // global settings are rebuilt from the .NET store as well, even if their own file
                // exists.
                Globals.LocalSettings = SettingsHelper.GetDefaultLocalSettings();
                Globals.LocalSettings = SettingsHelper.TransferLocalDotNetSettings(Globals.LocalSettings);
                SettingsHelper.SaveLocalSettings(Globals.LocalSettings);
            }
            else
            {
                // When the local file exists, both objects are loaded from disk and the .NET
                // settings stores are not consulted.
                Globals.LocalSettings = SettingsHelper.LoadLocalSettings();
                Globals.GlobalSettings = SettingsHelper.LoadGlobalSettings();
            }

            // set language - otherwise language is set the language detected on startup
            if (!Globals.GlobalSettings.AutoDetectLanguage)
            {
                // With auto-detect off, the stored language code is mapped to a culture.
                // DefaultThreadCurrentCulture sets the app-wide default, and the UI culture of
                // this thread decides which Resources.strings texts are loaded for the forms
                // created afterwards.
                var lang = Util.CultureUtils.GetLanguageForCode(Globals.GlobalSettings.Language);
                System.Globalization.CultureInfo.DefaultThreadCurrentCulture = new System.Globalization.CultureInfo(lang.Culture);
                System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(lang.Culture);
            }

            // Show messages in multiple lines.
            XtraMessageBox.SmartTextWrap = true;

            // LoadApplicationSettings reads the DevExpress options from the application
            // configuration. DirectX painting is forced only when the reported OS major version is
            // 10 or higher.
            WindowsFormsSettings.LoadApplicationSettings();
            if (Environment.OSVersion.Version.Major >= 10)
            {
                WindowsFormsSettings.ForceDirectXPaint();
            }
            // Both calls must come before the first window is created;
            // SetCompatibleTextRenderingDefault throws if a window already exists.
            Application.EnableVisualStyles(); // next efforts at fixing old window badness ;)
            Application.SetCompatibleTextRenderingDefault(false);

            // Load icon img
            try
            {
                // The icon resource depends on the skin setting: a Skin value of 1 picks the
                // inverted image, and any other value picks the normal one.
                var ass = Assembly.GetExecutingAssembly();
                string resAddr;
                if(Globals.GlobalSettings.Skin == 1)
                {
                    resAddr = "fvp3.Resources.fvp3-icon-inverted-256.png";
                }
                else
                {
                    resAddr = "fvp3.Resources.fvp3-icon-256.png";
                }
                // If the resource name is not found, GetManifestResourceStream returns null and
                // Image.FromStream throws. The catch then leaves FVP3_ICON_256_IMAGE as it was, so
                // code that reads it must cope with no image.
                Globals.FVP3_ICON_256_IMAGE = Image.FromStream(ass.GetManifestResourceStream(resAddr));
            }
            catch (Exception)
            {
                // unimportant
            }

            // The mode chosen here is recorded in Globals.FVP_OPENED_AS_SINGLE_INSTANCE so later
            // code can tell which startup path ran.
            if (Globals.GlobalSettings.SingleWindowMode)
            {
                // single-window mode
                Globals.FVP_OPENED_AS_SINGLE_INSTANCE = true;
                var args = Environment.GetCommandLineArgs();
                var appController = new SingleInstanceController();
                // Run blocks until the application shuts down; the main form is built later, in
                // the controller's OnCreateMainForm.
                appController.Run(args);
            }
            else
            {
                // multi-window mode
                Globals.FVP_OPENED_AS_SINGLE_INSTANCE = false;
                // In multi-window mode each launch is a separate process. A null form means
                // licensing stopped startup, so Main returns without a message loop and the
                // process ends.
                var frmMain = doLoading();
                if (frmMain != null)
                {
                    Application.Run(frmMain);
                }
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Builds the main form behind the splash screen. The splash must be up before the slow
        /// licensing call, and the skins are registered before any skinned dialog that doLicensing
        /// may show. The splash is closed here only on success, because each false return in
        /// doLicensing closes it first.
        /// </summary>
        private static MainForm doLoading()
        {
            // show splash screen
            SplashScreenManager.ShowForm(typeof(AppSplashScreen), false, true);

            // Register a custom skin assembly
            Assembly ass = typeof(fvp3skins).Assembly;
            // Registering the fvp3skins assembly makes its custom skins available to MainForm and
            // to the licensing dialogs; loadDefaultSkin repeats this for the error paths.
            SkinManager.Default.RegisterAssembly(ass);

            // LICENSING
            bool licResult = false;
            // doLicensing runs on a thread-pool thread while this UI thread waits on GetResult, so
            // its awaits do not resume on the waiting thread. An exception thrown inside
            // doLicensing is rethrown here unwrapped.
            var t = System.Threading.Tasks.Task.Run(async () => licResult = await doLicensing());
            t.GetAwaiter().GetResult();

            // A false result means doLicensing has already closed the splash and shown its own
            // message, so this method only signals failure with null.
            if (!licResult)
            {
                // something terrible happened ... just don't start app
                return null;
            }

            // load recent-documents list
            RecentDocumentsHelper.LoadRecentDocuments();

            // load main form
            var frmMain = new MainForm();

            // load file id
            Globals.FvpFileIdUtil = new FileIdUtil(
                    Util.FileUtils.GetCurrentProcessDirectoryWithTrailingBackslash()
                        + @"lib\defs\fvpdefs.dat");

            // The definitions file is lib\defs\fvpdefs.dat beside the executable. A failure in
            // InitializePE is swallowed so the app still starts, with FvpFileIdUtil already
            // assigned.
            try
            {
                Globals.FvpFileIdUtil.InitializePE();
            }
            catch (Exception)
            {
                //unimportant
            }

            // Closed only after MainForm and the file-id utility exist, so the splash covers all
            // of the startup work.
            SplashScreenManager.CloseForm();

            return frmMain;
        }

        /// <summary>
        /// Registers the skin assembly again and selects the "FVP3 Blue" skin, so error dialogs are
        /// themed no matter which startup path called them.
        /// </summary>
        private static void loadDefaultSkin()
        {
            Assembly ass = typeof(fvp3skins).Assembly;
            SkinManager.Default.RegisterAssembly(ass);
            UserLookAndFeel.Default.SetSkinStyle("FVP3 Blue");
        }

        /// <summary>
        /// Used by doLicensing both for messages that stop startup and for warnings. It does not
        /// close the splash screen, so callers that end startup close it first.
        /// </summary>
        private static void showError(string msg)
        {
            loadDefaultSkin();
            XtraMessageBox.Show(msg, Resources.strings.Error,
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Returns false only when startup must stop. Every path that reaches the final return sets
        /// Globals.LicenseStateFvp to Trial, Registered or Expired, so the app can still open in a
        /// restricted state. With no license file it asks the server for a new trial. With an
        /// existing file it sorts the file into dummy expired, trial or registered, and checks
        /// trial and activated registered licenses online.
        /// </summary>
        private static async System.Threading.Tasks.Task<bool> doLicensing()
        {
            // The license directory must exist and be writable before the server is asked,
            // otherwise the received license could not be stored. The message for each failure
            // ends with the directory path.
            if (!LicUtils.LicenseFileExists())
            {
                // cannot even create directory to license file
                if (!Util.FileUtils.CreateDirectory(LicUtils.GetLicenseDir()))
                {
                    SplashScreenManager.CloseForm();
                    showError(Resources.strings.LicErrorCouldNotStart
                        + " " + Resources.strings.LicErrorCouldNotCreateDirectory
                        + " " + LicUtils.GetLicenseDir());
                    return false;
                }

                // verify that application can actually write to license directory
                if (!Util.FileUtils.IsDirectoryWritable(LicUtils.GetLicenseDir(), false))
                {
                    SplashScreenManager.CloseForm();
                    showError(Resources.strings.LicErrorCouldNotStart
                        + " " + Resources.strings.LicErrorDirectoryMustBeWriteable
                        + " " + LicUtils.GetLicenseDir());
                    return false;
                }

                // no license file, need to generate trial license
                Tuple<int, string> result = await OnlineLicUtils.GetNewTrialLicense();

                // Status 11 is the only code treated as a new trial. The license is then checked
                // four ways: the save succeeds, the received text validates as a trial, the file
                // exists afterwards, and the file read back validates. A file that was altered or
                // lost between writing and reading therefore stops startup.
                if (result.Item1 == 11)
                {
                    // trial license generated correctly
                    // save the license file
                    if (!LicUtils.SaveLicenseFile(result.Item2))
                    {
                        SplashScreenManager.CloseForm();
                        showError(Resources.strings.LicErrorCouldNotStart);
                        return false;
                    }

                    // verify license file type (some newer time-bomb exploits will bring the license back to original in the above step)
                    if (!LicUtils.ValidateTrialLicense(result.Item2))
                    {
                        SplashScreenManager.CloseForm();
                        showError(Resources.strings.LicErrorCouldNotStart);
                        return false;
                    }

                    // double-check that it saved correctly
                    if (!LicUtils.LicenseFileExists())
                    {
                        SplashScreenManager.CloseForm();
                        showError(Resources.strings.LicErrorCouldNotStart);
                        return false;
                    }

                    // load the license file then verify
                    if (!LicUtils.ValidateTrialLicense(LicUtils.LoadLicenseFileData()))
                    {
                        SplashScreenManager.CloseForm();
                        showError(Resources.strings.LicErrorCouldNotStart);
                        return false;
                    }

                    // verified
                    Globals.LicenseStateFvp = LicenseState.Trial;
                    // The remaining days come from the license text received from the server, not
                    // from the file read back.
                    Globals.TrialDaysLeft = LicUtils.GetTrialDaysLeft(result.Item2);
                }
                else if (result.Item1 == 12 || result.Item1 == 14 || result.Item1 == 15)
                {
                    // no new trial possible - store an expired trial license
                    LicUtils.SaveLicenseFile(LicUtils.GetDummyExpiredTrialLicense());
                    // Codes 12, 14 and 15 store the dummy expired trial, so later starts take the
                    // dummy branch below without contacting the server; the save result is not
                    // checked.
                    Globals.LicenseStateFvp = LicenseState.Expired;
                }
                else if (result.Item1 == 3)
                {
                    // could not connect to the license server
                    if (Settings.Default.InitialLicenseSet)
                    {
                        // Code 3 lets the app open as expired when InitialLicenseSet is true. Only
                        // when that setting is false does the connection dialog stop startup.
                        Globals.LicenseStateFvp = LicenseState.Expired;
                    }
                    else
                    {
                        // The skin is applied and the splash closed before the modal help dialog
                        // opens, so the dialog is not hidden behind the splash.
                        loadDefaultSkin();
                        SplashScreenManager.CloseForm();
                        var dlg = new OkHelpDialog(Resources.strings.LicErrorConnectionErrorTitle,
                            Resources.strings.LicErrorCouldNotStart + "\n\n" + Resources.strings.LicErrorConnectMessage,
                            Resources.strings.LicErrorConnectClickHelp,
                            UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=connect"),
                            false, true);
                        dlg.StartPosition = FormStartPosition.CenterScreen;
                        dlg.ShowDialog();
                        return false;
                    }
                }
                else if (Settings.Default.InitialLicenseSet)
                {
                    // license generation error
                    Globals.LicenseStateFvp = LicenseState.Expired;
                }
                else
                {
                    // license generation error
                    SplashScreenManager.CloseForm();
                    // Any other status stops startup only when InitialLicenseSet is false, and the
                    // code is appended to the message; for example, a status of 7 ends the text
                    // with "Error: 7".
                    showError(Resources.strings.LicErrorCouldNotStartActivation + " " + Resources.strings.Error + ": " + result.Item1);
                    return false;
                }
            }
            else
            {
                // license file exists - read its data
                string licData = LicUtils.LoadLicenseFileData();

                // check what type of license state is indicated
                if (LicUtils.IsDummyTrialLicense(licData))
                {
                    // if we are running a dummy expired trial license, it is expired
                    Globals.LicenseStateFvp = LicenseState.Expired;
                }
                else if (LicUtils.ValidateTrialLicense(licData))
                {
                    // Verify trial expiration ...
                    // 1) local check - ensure it's <= 14
                    int timeLeftLocal = LicUtils.GetTrialDaysLeft(licData);
                    // Trial days are first judged locally. Zero or less means expired, more than
                    // 14 is rejected as inconsistent, and only values from 1 to 14 reach the
                    // online check; for example, 5 days left is sent to the server, while 15 is
                    // not.
                    if (timeLeftLocal <= 0)
                    {
                        // Trial has expired
                        Globals.LicenseStateFvp = LicenseState.Expired;
                    }
                    else if (timeLeftLocal > 14)
                    {
                        // Something is wrong - date started is further in the future than trial length
                        Globals.LicenseStateFvp = LicenseState.Expired;
                    }
                    else
                    {
                        // 2) online check - verify registry is valid
                        int onlineTrialState = await OnlineLicUtils.CheckTrialLicense();
                        // Codes 21, 1, 3 and 5 keep the trial running with the locally computed
                        // day count.
                        if (onlineTrialState == 21
                            || onlineTrialState == 1
                            || onlineTrialState == 3
                            || onlineTrialState == 5)
                        {
                            // trial still running 
                            Globals.LicenseStateFvp = LicenseState.Trial;
                            Globals.TrialDaysLeft = timeLeftLocal;
                        }
                        else if (onlineTrialState == 22
                            || onlineTrialState == 23)
                        {
                            // trial has expired on the server
                            LicUtils.SaveLicenseFile(LicUtils.ExpireTrialForLicense(licData));
                            // Codes 22 and 23 replace the stored license with the text returned by
                            // ExpireTrialForLicense; the save result is not checked.
                            Globals.LicenseStateFvp = LicenseState.Expired;
                        }
                        else if (onlineTrialState == 4
                            || onlineTrialState == 6)
                        {
                            // Codes 4 and 6 mark the app expired and report the code. The method
                            // still returns true, so this dialog appears while the splash screen
                            // is open.
                            Globals.LicenseStateFvp = LicenseState.Expired;
                            showError(Resources.strings.LicErrorTrialActivation + " " + Resources.strings.Error + ": " + onlineTrialState);
                        }
                        else
                        {
                            // some generic verification error - treat as not-verified
                            Globals.LicenseStateFvp = LicenseState.Expired;
                            showError(Resources.strings.LicErrorTrialActivation + " " + Resources.strings.Error + ": " + onlineTrialState);
                        }
                    }
                }
                else if (LicUtils.ValidateRegLicense(licData))
                {
                    // check license activated state
                    if (LicUtils.GetRegActivatedState(licData) != LicUtils.LicActivatedState.Activated)
                    {
                        // A registered license that is not in the Activated state opens as expired
                        // without any online check.
                        Globals.LicenseStateFvp = LicenseState.Expired;
                    }
                    else
                    {
                        // activated license, check stuff online
                        int onlineRegState = await OnlineLicUtils.CheckRegLicense(licData);

                        if(onlineRegState == 42)
                        {
                            // Status 42 replaces the registered license with the dummy expired
                            // trial, so later starts take the dummy branch instead of the
                            // registered one.
                            LicUtils.SaveLicenseFile(LicUtils.GetDummyExpiredTrialLicense());
                            Globals.LicenseStateFvp = LicenseState.Expired;
                            showError(Resources.strings.LicErrorRevokedKey);
                        }
                        else if (onlineRegState == 44)
                        {
                            // Status 44 stores the license marked as deactivated. A null or empty
                            // result leaves the file unchanged, but this session is expired either
                            // way.
                            string newData = LicUtils.SetRegLicenseAsDeactivated(licData);
                            if (!String.IsNullOrEmpty(newData))
                            {
                                LicUtils.SaveLicenseFile(newData);
                            }
                            Globals.LicenseStateFvp = LicenseState.Expired;
                            showError(Resources.strings.LicErrorComputerLicenseDeactivated);
                        }
                        else if (onlineRegState == 43
                            || onlineRegState == 45)
                        {
                            // Codes 43 and 45 leave the file untouched, so the next start checks
                            // it online again.
                            Globals.LicenseStateFvp = LicenseState.Expired;
                            showError(Resources.strings.LicErrorInvalidLicense);
                        }
                        else if (onlineRegState == 41
                                 || onlineRegState == 3)
                        {
                            // Codes 41 and 3 here, and 1, 4, 5 and 6 in the next branch, all keep
                            // the registered state; any other code falls through to expired.
                            Globals.LicenseStateFvp = LicenseState.Registered;
                        }
                        else if (onlineRegState == 1
                                 || onlineRegState == 4
                                 || onlineRegState == 5
                                 || onlineRegState == 6)
                        {
                            Globals.LicenseStateFvp = LicenseState.Registered;
                        }
                        else
                        {
                            // some generic verification error - treat as not-verified
                            Globals.LicenseStateFvp = LicenseState.Expired;
                        }
                    }
                }
                else
                {
                    // some unknown license - no idea whats going on - write a dummy expired trial license
                    Globals.LicenseStateFvp = LicenseState.Expired;
                    // Overwriting an unrecognised file with the dummy makes later starts take the
                    // dummy branch directly.
                    LicUtils.SaveLicenseFile(LicUtils.GetDummyExpiredTrialLicense());
                }
            }

            // Reached by every path that did not stop startup, and each of those paths has set the
            // license state.
            return true;
        }
        #endregion

        #region Classes 
        /// <summary>
        /// Uses the Visual Basic application framework to allow a single process. The first launch
        /// runs normally, and a later launch raises StartupNextInstance in the first process and
        /// then exits.
        /// </summary>
        public class SingleInstanceController : Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        {
            public SingleInstanceController()
            {
                // IsSingleInstance has to be set before Run is called, which is why it is set in
                // the constructor together with the handler.
                IsSingleInstance = true;
                StartupNextInstance += this_StartupNextInstance;
            }

            void this_StartupNextInstance(object sender, Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs e)
            {
                // MainForm here is the framework's property, cast to this app's MainForm type.
                // Only a forwarded command line with more than one entry opens a file, and the
                // entry at index 1 goes to DoOpenFile; a shorter command line changes nothing.
                MainForm form = MainForm as MainForm;
                if (e.CommandLine.Count > 1)
                {
                    form.DoOpenFile(e.CommandLine[1]);
                }
            }

            /// <summary>
            /// The framework calls this to get the form it runs, so doLoading, with its splash
            /// screen and licensing, runs here rather than in Main.
            /// </summary>
            protected override void OnCreateMainForm()
            {
                var mf = doLoading();
                // Assigning a SelfClosingForm instead of leaving MainForm null gives the framework
                // a form to run after a failed startup.
                if (mf == null)
                {
                    // fully close app upon error
                    MainForm = new SelfClosingForm();
                }
                else
                {
                    MainForm = mf;
                }
            }
        }
        #endregion
    }

    /// <summary>
    /// A Component whose constructor registers the fvp3skins assembly, so creating one makes the
    /// custom skins available; the same registration is also done in doLoading and loadDefaultSkin.
    /// </summary>
    public class SkinRegistration : System.ComponentModel.Component
    {
        public SkinRegistration()
        {
            SkinManager.Default.RegisterAssembly(typeof(fvp3skins).Assembly);
        }
    }
}
