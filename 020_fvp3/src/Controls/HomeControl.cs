/*
 * Home screen control offering open, convert and help-me-decide actions, each forwarded to an
 * IHomeOperations host. The constructor that takes a host keeps it only through a weak reference,
 * replaces the designer texts with localized strings and applies skin-dependent colors. Every
 * click handler resolves that reference first and does nothing when there is no host or the host
 * has been collected. On load, the two labels and the help link are centered horizontally.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using fvp3.Forms;
using fvp3.Helper;

namespace fvp3.Controls
{
    public partial class HomeControl : DevExpress.XtraEditors.XtraUserControl
    {

        // Composition

        WeakReference<IHomeOperations> homeOperationsWeakReference;


        // Construction/Destruction

        public HomeControl()
        {
            // With this constructor the weak reference stays null, so every click is ignored.
            InitializeComponent();
        }

        public HomeControl(IHomeOperations homeOperations)
        {
            // Must run first, since it creates the controls that the lines below change.
            InitializeComponent();

            // Weak reference so we do not prevent garbage collection
            this.homeOperationsWeakReference = new WeakReference<IHomeOperations>(homeOperations);

            // Strings
            this.welcomeLabel.Text = fvp3.Resources.strings.HomeWelcomeToFVP;
            this.questionLabel.Text = fvp3.Resources.strings.HomeWhatToDo;
            this.simpleButton2.Text = fvp3.Resources.strings.HomeOpenAFile;
            // The convert-a-file button still gets its text and colors here, but it stays hidden
            // because the designer sets it invisible.
            this.simpleButton1.Text = fvp3.Resources.strings.HomeConvertAFile;
            this.simpleButton3.Text = fvp3.Resources.strings.HomeConvertFiles;
            this.hyperlinkLabelControl1.Text = fvp3.Resources.strings.HomeHelpDecideLink;

            // Colors
            this.welcomeLabel.ForeColor = SkinHelper.PrimaryColor();
            SkinHelper.SetPrimaryButtonColors(this.simpleButton1);
            SkinHelper.SetPrimaryButtonColors(this.simpleButton2);
            SkinHelper.SetPrimaryButtonColors(this.simpleButton3);
            // Exact, case-sensitive string match; any other skin keeps the designer colors and the
            // primary color.
            var skinName = SkinHelper.CurrentSkinName();
            if (skinName == "FVP3 Blue")
            {
                this.questionLabel.Appearance.ForeColor = Color.FromArgb(0x21, 0x21, 0x21);
                this.hyperlinkLabelControl1.AppearanceHovered.ForeColor = Color.FromArgb(0x21, 0x21, 0x21);
                this.hyperlinkLabelControl1.ForeColor = Color.FromArgb(0x21, 0x21, 0x21);
            }
            else if (skinName == "FVP3 Dark")
            {
                // Overrides the primary color set above, so on the dark skin the title is white.
                this.welcomeLabel.ForeColor = Color.White;
            }
        }

        private void simpleButton2_Click(object sender, EventArgs e)
        {
            IHomeOperations homeOperations;
            // TryGetTarget fails once the host has been collected.
            if (this.homeOperationsWeakReference != null && this.homeOperationsWeakReference.TryGetTarget(out homeOperations))
            {
                homeOperations.DoOpenFile();
            }
        }

        private void simpleButton1_Click(object sender, EventArgs e)
        {
            IHomeOperations homeOperations;
            if (this.homeOperationsWeakReference != null && this.homeOperationsWeakReference.TryGetTarget(out homeOperations))
            {
                homeOperations.DoConvertFile();
            }
        }

        private void simpleButton3_Click(object sender, EventArgs e)
        {
            IHomeOperations homeOperations;
            if (this.homeOperationsWeakReference != null && this.homeOperationsWeakReference.TryGetTarget(out homeOperations))
            {
                // Null means no presets file is passed.
                homeOperations.DoConvertMultipleFiles(null);
            }
        }

        private void hyperlinkLabelControl1_Click(object sender, EventArgs e)
        {
            IHomeOperations homeOperations;
            if (this.homeOperationsWeakReference != null && this.homeOperationsWeakReference.TryGetTarget(out homeOperations))
            {
                homeOperations.DoShowHelpMeDecide();
            }
        }

        private void HomeControl_Load(object sender, EventArgs e)
        {
            // Centers using integer division on the control's width at load time, e.g. 800 / 2 -
            // 455 / 2 = 400 - 227 = 173, which is the designer's x. The buttons are not moved.
            this.welcomeLabel.Location = new Point(this.Size.Width / 2 - this.welcomeLabel.Width / 2, this.welcomeLabel.Location.Y);
            this.questionLabel.Location = new Point(this.Size.Width / 2 - this.questionLabel.Width / 2, this.questionLabel.Location.Y);
            this.hyperlinkLabelControl1.Location = new Point(this.Size.Width / 2 - this.hyperlinkLabelControl1.Width / 2, this.hyperlinkLabelControl1.Location.Y);
        }
    }
}
