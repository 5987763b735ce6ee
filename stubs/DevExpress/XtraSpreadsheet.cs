// Stand-in for DevExpress.XtraSpreadsheet localizer and conditional-format icon sets (the control itself
// is in XtraSpreadsheet.ControlAndCommands.cs): plain names and blank icon strips.
using System;
using System.Drawing;

namespace DevExpress.XtraSpreadsheet.Localization
{
    public enum XtraSpreadsheetStringId { Caption_Custom }

    public static partial class XtraSpreadsheetLocalizer
    {
        public static string GetString(XtraSpreadsheetStringId id)
        {
            var s = id.ToString();
            int i = s.IndexOf('_');
            return i >= 0 ? s.Substring(i + 1) : s;
        }
    }
}

namespace DevExpress.XtraSpreadsheet.Model
{
    /// <summary>Conditional-format icon sets (names follow the spreadsheet file format's icon-set list).</summary>
    public enum IconSetType
    {
        None, Arrows3, ArrowsGray3, Flags3, TrafficLights13, TrafficLights23, Signs3, Symbols3, Symbols23, Stars3, Triangles3,
        Arrows4, ArrowsGray4, RedToBlack4, Rating4, TrafficLights4, Arrows5, ArrowsGray5, Rating5, Quarters5, Boxes5
    }
}

namespace DevExpress.XtraSpreadsheet.Forms.Design
{
    /// <summary>Icon strips shown in the icon-set drop-down: plain blank images of the icon height.</summary>
    public static partial class IconsImageInfo
    {
        public static bool IsCustom { get; set; }
        public static int ImageHeight { get; set; } = 16;
        public static Image GetImage(DevExpress.XtraSpreadsheet.Model.IconSetType iconSetType) { return new Bitmap(ImageHeight * 5, ImageHeight); }
    }
}
