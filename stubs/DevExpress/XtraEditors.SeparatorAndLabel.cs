// Stand-in for DevExpress.XtraEditors (separator and label look-and-feel fvp3 uses).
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
