// Stand-in for DevExpress.XtraSplashScreen (splash and wait forms): shows the form modeless on the calling thread.
using System;
using System.Windows.Forms;

namespace DevExpress.XtraSplashScreen
{
    public partial class SplashScreen : DevExpress.XtraEditors.XtraForm
    {
        public SplashScreen() { FormBorderStyle = FormBorderStyle.None; StartPosition = FormStartPosition.CenterScreen; ShowInTaskbar = false; }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }

    public partial class WaitForm : DevExpress.XtraEditors.XtraForm
    {
        public WaitForm() { FormBorderStyle = FormBorderStyle.None; StartPosition = FormStartPosition.CenterParent; ShowInTaskbar = false; }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }

    public enum ParentFormState { Locked, Unlocked }

    public partial class SplashScreenManager : System.ComponentModel.Component
    {
        Form form;
        readonly Type formType;
        public SplashScreenManager() { }
        public SplashScreenManager(Form parentForm, Type splashFormType, bool useFadeIn, bool useFadeOut) { ParentForm = parentForm; formType = splashFormType; }
        public SplashScreenManager(Form parentForm, Type splashFormType, bool useFadeIn, bool useFadeOut, bool allowGlowEffect) : this(parentForm, splashFormType, useFadeIn, useFadeOut) { }
        public static SplashScreenManager Default { get; private set; }
        public Form ParentForm { get; set; }
        public bool IsSplashFormVisible { get { return form != null && !form.IsDisposed && form.Visible; } }
        public static void ShowForm(Type type) { ShowForm(null, type); }
        public static void ShowForm(Type type, bool useFadeIn, bool useFadeOut) { ShowForm(null, type); }
        public static void ShowForm(Form parent, Type type) { CloseForm(false); Default = new SplashScreenManager(parent, type, false, false); Default.Show(); }
        public static void ShowForm(Form parent, Type type, bool useFadeIn, bool useFadeOut) { ShowForm(parent, type); }
        /// <summary>
        /// The last flag is ignored here, so an open form is closed and replaced; DevExpress, given
        /// true, throws when a splash form is already shown.
        /// </summary>
        public static void ShowForm(Form parent, Type type, bool useFadeIn, bool useFadeOut, bool throwExceptionIfAlreadyOpened) { ShowForm(parent, type); }
        public static void ShowForm(Form parent, Type type, bool useFadeIn, bool useFadeOut, ParentFormState state) { ShowForm(parent, type); }
        public static void ShowDefaultWaitForm() { ShowForm(typeof(WaitForm)); }
        /// <summary>
        /// Caption and description are dropped here, while DevExpress shows them on the wait form.
        /// </summary>
        public static void ShowDefaultWaitForm(string caption, string description) { ShowDefaultWaitForm(); }
        public static void CloseForm() { CloseForm(false); }
        public static void CloseForm(bool throwExceptionIfAlreadyClosed) { Default?.Close(); Default = null; }
        /// <summary>
        /// The delay and the parent form are ignored here; DevExpress waits that many milliseconds
        /// and then activates the parent form.
        /// </summary>
        public static void CloseForm(bool throwExceptionIfAlreadyClosed, int closingDelay, Form parentForm) { CloseForm(false); }
        public void ShowWaitForm() { Show(); }
        public void CloseWaitForm() { Close(); }
        public void SendCommand(Enum cmd, object arg)
        {
            Run(() => { if (form is SplashScreen s) s.ProcessCommand(cmd, arg); else if (form is WaitForm w) w.ProcessCommand(cmd, arg); });
        }
        void Run(Action a)
        {
            if (form == null || form.IsDisposed) return;
            if (form.InvokeRequired) form.Invoke(a); else a();
            form.Refresh();
        }
        void Show()
        {
            if (IsSplashFormVisible || formType == null) return;
            form = (Form)Activator.CreateInstance(formType);
            form.Show();
            form.Refresh();
        }
        void Close()
        {
            var f = form; form = null;
            if (f == null || f.IsDisposed) return;
            if (f.InvokeRequired) f.BeginInvoke((Action)f.Close); else f.Close();
        }
    }
}
