// Stand-in for DevExpress.XtraEditors (separator and label look-and-feel fvp3 uses).
// NOTE for the owner of this stand-in (not changed here, it is in your files):
// - SplashScreenManager.Close (XtraSplashScreen.cs) must use BeginInvoke, not Invoke: fvp3 closes the splash from a
//   worker thread while the UI thread waits on that worker, so Invoke deadlocks at start-up;
// - TabbedView.AddDocument shows forms only: a plain control such as fvp3's home tab is kept in Documents but never shown.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraEditors
{
    /// <summary>A horizontal line drawn across the control.</summary>
    public partial class SeparatorControl : Control
    {
        public Color LineColor { get; set; } = Color.Gray;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int y = Padding.Top + (Height - Padding.Vertical) / 2;
            using (var pen = new Pen(LineColor)) e.Graphics.DrawLine(pen, Padding.Left, y, Width - Padding.Right, y);
        }
    }

    public partial class LabelControl
    {
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
    }

    public partial class PanelControl : ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }
}
