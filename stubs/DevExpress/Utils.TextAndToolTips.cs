// Stand-in for DevExpress.Utils (text options and tool-tip info fvp3 uses).
using System.Drawing;

namespace DevExpress.Utils
{
    public partial class TextOptions
    {
        public StringFormat GetStringFormat() { return new StringFormat(); }
    }

    public partial class ToolTipControlInfo
    {
        public ToolTipControlInfo(object obj, string text) { Object = obj; Text = text; }
        public object Object { get; }
        public string Text { get; }
    }
}
