// Stand-in for DevExpress.Skins and DevExpress.LookAndFeel colours: the members 009 reads. Colours are the
// Windows system colours and fixed named colours; no skin is rebuilt.
using System.Drawing;

namespace DevExpress.Skins
{
    public static partial class CommonColors
    {
        public const string Window = "Window", WindowText = "WindowText", Control = "Control", ControlText = "ControlText";
        public const string Highlight = "Highlight", HighlightText = "HighlightText", DisabledText = "DisabledText", DisabledControl = "DisabledControl";
    }
    public partial class SkinColors
    {
        public Color GetColor(string name)
        {
            switch (name)
            {
                case CommonColors.Window: return SystemColors.Window;
                case CommonColors.WindowText: return SystemColors.WindowText;
                case CommonColors.Highlight: return SystemColors.Highlight;
                case CommonColors.HighlightText: return SystemColors.HighlightText;
                case CommonColors.DisabledText: return SystemColors.GrayText;
                case CommonColors.ControlText: return SystemColors.ControlText;
                default: return SystemColors.Control;
            }
        }
    }
    public partial class Skin
    {
        public SkinColors Colors { get; } = new SkinColors();
        public Color ConvertColorByBaseColor(Color color) { return color; }
    }
}

namespace DevExpress.LookAndFeel
{
    public static partial class DXSkinColors
    {
        public static partial class IconColors
        {
            public static Color Blue { get; } = Color.FromArgb(30, 139, 205);
            public static Color Yellow { get; } = Color.FromArgb(255, 176, 0);
            public static Color Red { get; } = Color.FromArgb(209, 52, 56);
            public static Color Green { get; } = Color.FromArgb(57, 165, 93);
            public static Color Black { get; } = Color.FromArgb(64, 64, 64);
        }
        public static partial class FillColors
        {
            public static Color Success { get; } = Color.FromArgb(57, 165, 93);
            public static Color Warning { get; } = Color.FromArgb(255, 176, 0);
            public static Color Question { get; } = Color.FromArgb(30, 139, 205);
            public static Color Danger { get; } = Color.FromArgb(209, 52, 56);
        }
    }
}

namespace DevExpress.Utils.Svg
{
    public static partial class SvgPaletteHelper
    {
        /// <summary>No skin palette is rebuilt: each colour stays as given.</summary>
        public static DevExpress.Utils.Design.ISvgPaletteProvider GetSvgPalette(DevExpress.LookAndFeel.UserLookAndFeel lookAndFeel, DevExpress.Utils.Drawing.ObjectState state) { return new PlainPalette(); }
        sealed class PlainPalette : DevExpress.Utils.Design.ISvgPaletteProvider { public System.Drawing.Color GetColor(System.Drawing.Color c) { return c; } }
    }
}
