/*
 * Shows a wait window for a LoadTask. When the form is shown, a BackgroundWorker runs the task's
 * Execute, and on completion it sets finished and closes the form. Closing the window earlier asks
 * the user to confirm: a yes cancels the task and closes the window, and a no keeps it open.
 * Callers read Cancelled afterwards; the return value of Execute is not kept by the form, so the
 * result and the error stay on the LoadTask.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace fvp3.Task
{
    public partial class LoadTaskForm : DevExpress.XtraEditors.XtraForm
    {
        LoadTask loadTask;
        string title;
        string message;
        string cancelMessage;
        bool finished;
        bool cancelled;
        object cancelLock = new object();

        public LoadTaskForm(LoadTask loadTask)
        {
            this.finished = false;
            this.cancelled = false;
            this.loadTask = loadTask;
            this.cancelMessage = Resources.strings.LoadTaskCancelMessage;
            InitializeComponent();

            this.Text = Resources.strings.Loading;
            labelControl1.Text = Resources.strings.Loading + "...";
        }

        public bool Cancelled()
        {
            return this.cancelled;
        }

        public void SetStrings(String title, String message)
        {
            this.title = title;
            this.message = message;
            this.Text = title;
            labelControl1.Text = message;
        }

        public void SetCancelMessage(string msg)
        {
            this.cancelMessage = msg;
        }

        /// <summary>
        /// The work starts on Shown rather than on Load, so the window is visible first. The
        /// completion handler runs on the UI thread, where calling Close is allowed.
        /// </summary>
        private void LoadTaskForm_Shown(object sender, EventArgs e)
        {
            this.finished = false;
            this.cancelled = false;

            var bw = new BackgroundWorker();
            bw.DoWork += new DoWorkEventHandler((object o, DoWorkEventArgs args) =>
            {
                this.loadTask.Execute();
            });
            bw.RunWorkerCompleted += new RunWorkerCompletedEventHandler((object o, RunWorkerCompletedEventArgs args) =>
            {
                // An exception thrown by Execute arrives as args.Error and is reported to callers
                // as a cancellation.
                if (args.Error != null)
                    this.cancelled = true;
                finished = true;
                this.Close();
            });
            bw.WorkerReportsProgress = true;
            bw.RunWorkerAsync();
        }

        /// <summary>
        /// Centres the label using the form's outer width; for example, a form 400 wide and a label
        /// 70 wide give x = 200 - 35 = 165.
        /// </summary>
        private void LoadTaskForm_Load(object sender, EventArgs e)
        {
            // center text
            labelControl1.Location =
                new System.Drawing.Point(
                    this.Size.Width / 2 - labelControl1.Width / 2,
                    labelControl1.Location.Y);
        }

        /// <summary>
        /// On normal completion, finished is already true when Close runs, so no question is asked.
        /// The message box keeps processing messages, so the task may finish while it is open, and
        /// finished is therefore checked again after a no answer.
        /// </summary>
        private void LoadTaskForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            lock(cancelLock)
            {
                if(!finished)
                {
                    if (XtraMessageBox.Show(this, cancelMessage, Resources.strings.Cancel + "?",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // A yes sets the task's cancel flag and lets the form close at once; the
                        // worker keeps running until Execute checks that flag.
                        this.loadTask.Cancel();
                        this.cancelled = true;
                        e.Cancel = false;
                    }
                    else
                    {
                        if(finished)
                        {
                            // ok finished after the cancel message was shown
                            e.Cancel = false;
                        }
                        else
                        {
                            e.Cancel = true;
                        }
                    }
                }
            }
        }
    }
}
