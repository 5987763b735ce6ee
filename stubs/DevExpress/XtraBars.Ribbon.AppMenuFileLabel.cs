// Stand-in for DevExpress.XtraBars.Ribbon's application-menu file label: a plain label that
// raises LabelClick when clicked.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraBars.Ribbon
{
    public partial class AppMenuFileLabel : Label
    {
        public AppMenuFileLabel()
        {
            Click += (s, e) => LabelClick?.Invoke(this, EventArgs.Empty);
        }

        public DevExpress.Utils.AppearanceObject Appearance { get; } = new DevExpress.Utils.AppearanceObject();
        public AppMenuFileLabelImageOptions ImageOptions { get; } = new AppMenuFileLabelImageOptions();
        public bool AutoHeight { get { return AutoSize; } set { AutoSize = value; } }
        public string Caption { get { return Text; } set { Text = value; } }
        public bool ShowCheckButton { get; set; }
        public bool ShowToolTips { get; set; }
        public string ToolTip { get; set; }
        public event EventHandler LabelClick;
    }

    public partial class AppMenuFileLabelImageOptions
    {
        public DevExpress.XtraEditors.ImageOptions Glyph { get; } = new DevExpress.XtraEditors.ImageOptions();
    }
}
