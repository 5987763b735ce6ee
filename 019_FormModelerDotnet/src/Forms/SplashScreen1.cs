/*
 * Shows a centred status line above a progress bar and updates either one from commands sent to
 * the splash screen.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraSplashScreen;

namespace FormModeler_Dotnet
{
    /// <summary>Splash with a progress bar and a context line, driven by DotNetForm's commands.</summary>
    public partial class SplashScreen1 : SplashScreen
    {
        public enum SplashScreenCommand { SetProgress, SetContext, SetMaximum }

        private readonly ProgressBar progress = new ProgressBar { Dock = DockStyle.Bottom };
        private readonly Label context = new Label { Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter };

        public SplashScreen1()
        {
            Controls.Add(context);
            // Added after the label, so the bar docks to the bottom first and the fill label takes
            // the remaining space.
            Controls.Add(progress);
        }

        public override void ProcessCommand(Enum cmd, object arg)
        {
            base.ProcessCommand(cmd, arg);
            switch ((SplashScreenCommand)cmd)
            {
                // arg must be an int for both progress commands and a string for SetContext, or
                // the cast throws. Send SetMaximum before any SetProgress above the old maximum,
                // because the bar rejects values outside its range.
                case SplashScreenCommand.SetProgress: progress.Value = (int)arg; break;
                case SplashScreenCommand.SetContext: context.Text = (string)arg; break;
                case SplashScreenCommand.SetMaximum: progress.Maximum = (int)arg; break;
            }
        }
    }
}
