/*
 * Static entry points that a host calls to show WinForms and DevExpress dialogs and splash
 * screens, read and write settings, and store user info. Most dialog methods take the shared lock,
 * start an STA thread that runs a modal form, and block the caller until that thread ends. They
 * then return the dialog's outcome through the shared static result field, with the literal text
 * "null" on cancel. SetPluginPath has to run before anything that uses m_pluginpath: the export
 * form, the corner editor's output path and the user-info file. FormExtensions gives any form its
 * own message-loop thread.
 */
using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.IO;
using System.Drawing.Imaging;

using DevExpress.Spreadsheet;
using DevExpress.XtraSpreadsheet;
using DevExpress.XtraEditors;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using DevExpress.Spreadsheet.Export;
using FormModeler_Dotnet.Control.Common;
using System.Globalization;

namespace FormModeler_Dotnet
{
    public class DotNetForm
    {
        /// <summary>
        /// Thread for the pattern, corner, formwork and setting dialogs; each of those calls
        /// replaces it with a new thread.
        /// </summary>
        private static System.Threading.Thread _thread;
        /// <summary>
        /// Written by the worker thread and read by the caller after Join, so this one field is
        /// shared by every blocking dialog method; lockObject keeps two calls from overwriting each
        /// other's value.
        /// </summary>
        private static string result;

        /// <summary>
        /// Base folder for export output and dll\dllinfo.txt; stays null until SetPluginPath is
        /// called, and Path.Combine throws ArgumentNullException on a null path.
        /// </summary>
        private static string m_pluginpath;
        public static string m_serial_type;
        public static string GetLocale()
        {
            // Returns the UI culture name, for example "en-US", or an empty name for the invariant
            // culture.
            return System.Globalization.CultureInfo.CurrentUICulture.ToString();
        }

        public static System.Windows.Forms.Form GetForm(string formName)
        {
            // Linear search of Application.OpenForms, which holds open forms from every UI thread
            // in the process. Returns the first form whose Name matches, or null if none does.
            foreach (System.Windows.Forms.Form frm in System.Windows.Forms.Application.OpenForms)
            {
                if (frm.Name == formName)
                {
                    return frm;
                }
            }
            return null;
        }

        private static ExportDataForm m_exportdataform;

        public static void SetPluginPath(string path)
        {
            m_pluginpath = path;
        }

        public static void SetSerialType(string type)
        {
            m_serial_type = type;
        }

        public static void ShowLoading()
        {
            // A splash that is already visible is closed first so SplashScreen1 replaces it.
            if (DevExpress.XtraSplashScreen.SplashScreenManager.Default != null && DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible)
            {
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm();
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(typeof(SplashScreen1));
            }
            else
            {
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(typeof(SplashScreen1));
            }
        }
        public static void HideLoading()
        {
            // Closes whichever splash form is current, whether ShowLoading or ShowLoading2 opened
            // it; HideLoading2 does the same.
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm();
        }
        public static void ShowLoading2()
        {
            if (DevExpress.XtraSplashScreen.SplashScreenManager.Default != null && DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible)
            {
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm();
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(typeof(LoadingForm));
            }
            else
            {
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(typeof(LoadingForm));
            }
        }
        public static void HideLoading2()
        {
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm();
        }
        public static void StateLoading(int i, string str)
        {
            // Requires a splash shown through ShowLoading, since these commands are
            // SplashScreen1's; with no splash, Default is null and this line throws.
            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SendCommand(SplashScreen1.SplashScreenCommand.SetProgress, i);
            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SendCommand(SplashScreen1.SplashScreenCommand.SetContext, str);
        }
        public static void SetMaximum(int i)
        {
            // Sets the scale that later StateLoading progress values are measured against, so call
            // it before the first StateLoading.
            DevExpress.XtraSplashScreen.SplashScreenManager.Default.SendCommand(SplashScreen1.SplashScreenCommand.SetMaximum, i);
        }
        /// <summary>
        /// Shared by every dialog-launch method so that only one of them starts a thread or touches
        /// result at a time.
        /// </summary>
        private static readonly object lockObject = new object();

        private static System.Threading.Thread _exportThread;
        /// <summary>
        /// Does not wait for the form: the lock is held only while the thread is launched, and the
        /// method returns as soon as the thread starts. The thread is not marked background, so its
        /// message loop keeps the process alive until the export form closes.
        /// </summary>
        public static void ShowExcelForm(string str)
        {
            Monitor.Enter(DotNetForm.lockObject);
            try
            {
                // When an ExportDataForm is already open, the thread that runs it is aborted
                // before a new one is created.
                if (DotNetForm.GetForm("ExportDataForm") != null)
                {
                    _exportThread.Abort();
                }

                _exportThread = new System.Threading.Thread(() =>
                {
                    // LoadingForm stays up while ExportDataForm is constructed and is closed just
                    // before the form's own message loop starts.
                    if (DevExpress.XtraSplashScreen.SplashScreenManager.Default != null && DevExpress.XtraSplashScreen.SplashScreenManager.Default.IsSplashFormVisible)
                    {
                        DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm();
                        DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(typeof(LoadingForm));
                    }
                    else
                    {
                        DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(typeof(LoadingForm));
                    }

                    m_exportdataform = new ExportDataForm();
                    // Both fields are assigned before Application.Run, so the form already has the
                    // output folder and the JSON text when it loads.
                    m_exportdataform.m_outpath = m_pluginpath;
                    m_exportdataform.json_data = str;

                    DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm();
                    // Gives this thread its own message loop; the call returns, and the thread
                    // ends, when the form closes.
                    System.Windows.Forms.Application.Run(m_exportdataform);
                });

                _exportThread.SetApartmentState(ApartmentState.STA);
                _exportThread.Start();
            }
            finally
            {
                Monitor.Exit(DotNetForm.lockObject);
            }
        }
        private static System.Threading.Thread _euroThread;
        /// <summary>
        /// Blocks until the selection dialog closes, then returns the form's result or "null".
        /// </summary>
        public static string ShowEUROSelectForm()
        {
            bool flag = false;
            Monitor.Enter(DotNetForm.lockObject);
            try
            {
                // An open EUROForm means an earlier call's thread is still running, and that
                // thread is aborted first.
                if (DotNetForm.GetForm("EUROForm") != null)
                {
                    _euroThread.Abort();
                }

                _euroThread = new System.Threading.Thread(() =>
                {
                    result = DotNetForm.ShowEUROSelectFunc();
                });
                _euroThread.SetApartmentState(System.Threading.ApartmentState.STA);
                // As a background thread it does not keep the process alive on its own.
                _euroThread.IsBackground = true;
                _euroThread.Name = "EUROForm";
                _euroThread.Start();
                // Join(TimeSpan) returns false on each 3-second timeout and true once the thread
                // has ended, so the loop waits without limit in 3-second slices.
                while (!flag)
                {
                    flag = _euroThread.Join(System.TimeSpan.FromSeconds(3));
                }

                return result;
            }
            finally
            {
                Monitor.Exit(DotNetForm.lockObject);
            }
        }
        private static string ShowEUROSelectFunc()
        {
            EUROSelectForm form = EUROSelectForm.GetInstance();
            // ShowDialog runs a modal loop on the STA worker thread; the string "null" is returned
            // rather than a null reference, so callers compare text.
            form.ShowDialog();
            if (form.DialogResult == DialogResult.OK)
            {
                return form.result;
            }
            else
            {
                return "null";
            }
        }
        /// <summary>
        /// Same blocking pattern as ShowEUROSelectForm, but no earlier dialog thread is checked or
        /// aborted.
        /// </summary>
        public static string ShowPatternSettingForm()
        {
            bool flag = false;
            Monitor.Enter(DotNetForm.lockObject);
            try
            {
                _thread = new System.Threading.Thread(() =>
                {
                    result = DotNetForm.ShowPatternSettingFunc();
                });
                _thread.SetApartmentState(System.Threading.ApartmentState.STA);
                _thread.IsBackground = true;
                _thread.Name = "PatternForm";
                _thread.Start();
                while (!flag)
                {
                    flag = _thread.Join(System.TimeSpan.FromSeconds(3));
                }

                return result;
            }
            finally
            {
                Monitor.Exit(DotNetForm.lockObject);
            }
        }
        private static string ShowPatternSettingFunc()
        {
            PatternSettingForm form = PatternSettingForm.GetInstance();
            form.ShowDialog();
            if (form.DialogResult == DialogResult.OK)
            {
                return form.m_result;
            }
            else
            {
                return "null";
            }
        }
        /// <summary>
        /// type and size are captured by the lambda and passed unchanged to EditCorner.GetInstance
        /// on the worker thread.
        /// </summary>
        public static string ShowEditCorner(int type, string size)
        {
            bool flag = false;
            Monitor.Enter(DotNetForm.lockObject);
            try
            {
                _thread = new System.Threading.Thread(() =>
                {
                    result = DotNetForm.ShowEditCornerFunc(type, size);
                });
                _thread.SetApartmentState(System.Threading.ApartmentState.STA);
                _thread.IsBackground = true;
                _thread.Name = "EditCorner";
                _thread.Start();
                while (!flag)
                {
                    flag = _thread.Join(System.TimeSpan.FromSeconds(3));
                }
                
                return result;
            }
            finally
            {
                Monitor.Exit(DotNetForm.lockObject);
            }
        }
        /// <summary>
        /// Maps the dialog result to a command string: OK gives "corneredit,&lt;result&gt;", Ignore
        /// gives "cornernext,&lt;result&gt;", Abort gives "pointselect" with no payload, Retry
        /// gives "formedit,&lt;result&gt;", and anything else gives "null". For example, OK with a
        /// result of "300" returns "corneredit,300".
        /// </summary>
        private static string ShowEditCornerFunc(int type, string size)
        {
            EditCorner form = EditCorner.GetInstance(type, size);
            // The corner editor receives the plugin folder before it is shown.
            form.m_outpath = m_pluginpath;
            form.ShowDialog();
            if (form.DialogResult == DialogResult.OK)
            {
                return "corneredit,"+form.result;
            }
            else if (form.DialogResult == DialogResult.Ignore)
            {
                return "cornernext,"+form.result;
            }
            else if (form.DialogResult == DialogResult.Abort)
            {
                return "pointselect";
            }
            else if (form.DialogResult == DialogResult.Retry)
            {
                return "formedit,"+form.result;
            }
            else
            {
                return "null";
            }
        }
        public static string ShowEditFormwork(int type, string size)
        {
            bool flag = false;
            Monitor.Enter(DotNetForm.lockObject);
            try
            {
                _thread = new System.Threading.Thread(() =>
                {
                    result = DotNetForm.ShowEditFormworkFunc(type, size);
                });
                _thread.SetApartmentState(System.Threading.ApartmentState.STA);
                _thread.IsBackground = true;
                _thread.Name = "EditFormwork";
                _thread.Start();
                while (!flag)
                {
                    flag = _thread.Join(System.TimeSpan.FromSeconds(3));
                }

                return result;
            }
            finally
            {
                Monitor.Exit(DotNetForm.lockObject);
            }
        }
        /// <summary>
        /// Like the corner mapping, but Abort here carries a payload, for example
        /// "pointselect,&lt;result&gt;", and there is no Retry case.
        /// </summary>
        private static string ShowEditFormworkFunc(int type, string size)
        {
            EditFormwork form = EditFormwork.GetInstance(type, size);
            form.ShowDialog();
            if (form.DialogResult == DialogResult.OK)
            {
                return "formworkedit," + form.result;
            }
            else if (form.DialogResult == DialogResult.Ignore)
            {
                return "formworknext," + form.result;
            }
            else if (form.DialogResult == DialogResult.Abort)
            {
                return "pointselect," + form.result;
            }
            else
            {
                return "null";
            }
        }
        public static string ShowSettingForm(int type)
        {
            bool flag = false;
            Monitor.Enter(DotNetForm.lockObject);
            try
            {
                _thread = new System.Threading.Thread(() =>
                {
                    result = DotNetForm.ShowSettingFormFunc(type);
                });
                _thread.SetApartmentState(System.Threading.ApartmentState.STA);
                _thread.IsBackground = true;
                _thread.Name = "SettingForm";
                _thread.Start();
                while (!flag)
                {
                    flag = _thread.Join(System.TimeSpan.FromSeconds(3));
                }
                
                return result;
            }
            finally
            {
                Monitor.Exit(DotNetForm.lockObject);
            }
        }
        /// <summary>
        /// Returns the form's result on OK; any other close, including the window's close box,
        /// gives "null".
        /// </summary>
        private static string ShowSettingFormFunc(int type)
        {
            SettingForm form = SettingForm.GetInstance(type);
            form.ShowDialog();
            if (form.DialogResult == DialogResult.OK)
            {
                return form.result;
            }
            else
            {
                return "null";
            }
        }
        public static string GetSettings()
        {
            // Joins the nine saved settings with the "!br!" separator in a fixed order, so callers
            // split on "!br!" and read them by position. For example, the values 1 through 9 give
            // "1!br!2!br!3!br!4!br!5!br!6!br!7!br!8!br!9".
            return "" + Properties.Settings.Default.FlattieLength + "!br!" +
                Properties.Settings.Default.EuroWidth + "!br!" +
                Properties.Settings.Default.EuroHeight + "!br!" +
                Properties.Settings.Default.OutcornerHeight + "!br!" +
                Properties.Settings.Default.IncornerHeight + "!br!" +
                Properties.Settings.Default.IncornerWidth + "!br!" +
                Properties.Settings.Default.IncornerDepth + "!br!" +
                Properties.Settings.Default.UsingWidth + "!br!" +
                Properties.Settings.Default.UsingHeight;
        }
        public static void GetJson(string json)
        {
            // Each section is read with the JObject indexer, which returns null for a missing key,
            // so JSON that lacks any of the six section names throws on HasValues. The EURO branch
            // also needs a "1200" object that contains "W600*H1200".
            JObject jRESULT = JObject.Parse(json);
            if (jRESULT["EURO"].HasValues)
            {
                int a = (int)((JObject)jRESULT["EURO"])["1200"]["W600*H1200"];
            }

            if (jRESULT["INCORNER"].HasValues)
            {
                JObject incorner = (JObject)jRESULT["INCORNER"];
            }
            if (jRESULT["OUTCORNER"].HasValues)
            {
                JObject outcorner = (JObject)jRESULT["OUTCORNER"];
            }
            if (jRESULT["JOINTFILLER"].HasValues)
            {
                JObject jointFiller = (JObject)jRESULT["JOINTFILLER"];
            }
            if (jRESULT["FLATTIE"].HasValues)
            {
                JObject flattie = (JObject)jRESULT["FLATTIE"];
            }
            if (jRESULT["BOTTOM"].HasValues)
            {
                JObject bottom = (JObject)jRESULT["BOTTOM"];
            }
        }

        public static string GetDeviceKey()
        {
            return FormModeler_Dotnet.Secret.GenerateHWID.generateKey();
        }
        public static void SaveUserInfo(string str)
        {
            // Writes with useHashing set to true; GetUserInfo decrypts with the same flag, and the
            // two flags must match for the text to decode.
            string encryptedString = FormModeler_Dotnet.Secret.HashClass.Encrypt(str, true);

            // StreamWriter overwrites the file, so only the latest encrypted line is kept; the dll
            // folder under m_pluginpath must already exist.
            StreamWriter swStreamWriter = new StreamWriter(Path.Combine(m_pluginpath, "dll\\dllinfo.txt"));
            swStreamWriter.WriteLine(encryptedString);
            swStreamWriter.Close();
        }
        public static string GetUserInfo()
        {
            if (System.IO.File.Exists(Path.Combine(m_pluginpath, "dll\\dllinfo.txt")))
            {
                string line = "";
                string last_line = "";

                StreamReader srStreamReader = new StreamReader(Path.Combine(m_pluginpath, "dll\\dllinfo.txt"));
                // Reads every line and keeps only the last one, which is the one that gets
                // decrypted.
                while ((line = srStreamReader.ReadLine()) != null)
                {
                    last_line = line;
                }
                srStreamReader.Close();

                return FormModeler_Dotnet.Secret.HashClass.Decrypt(last_line, true);
            }
            else
            {
                // A missing file gives null, unlike the dialog methods, which return the text
                // "null".
                return null;
            }
        }

        public static void PopUpMessage(string str)
        {
            // Runs on the caller's thread and blocks it until the message box is dismissed.
            System.Windows.Forms.MessageBox.Show(str);
        }
    }
    internal static class FormExtensions
    {
        /// <summary>
        /// Thread entry point for RunInNewThread: the form passed as the start parameter runs on
        /// this thread's own message loop.
        /// </summary>
        private static void ApplicationRunProc(object state)
        {
            System.Windows.Forms.Application.Run(state as Form);
        }

        /// <summary>
        /// Rejects a null form, and a form whose handle already exists because it has been shown,
        /// before starting an STA thread for it. isBackground decides whether that thread keeps the
        /// process alive.
        /// </summary>
        public static void RunInNewThread(this Form form, bool isBackground)
        {
            if (form == null)
                throw new ArgumentNullException("form");

            if (form.IsHandleCreated)
                throw new InvalidOperationException("Form is already running.");

            Thread thread = new Thread(ApplicationRunProc);
            thread.SetApartmentState(ApartmentState.STA);
            thread.IsBackground = isBackground;
            thread.Start(form);
        }
    }
}
