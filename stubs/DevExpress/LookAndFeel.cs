// Stand-in for DevExpress.LookAndFeel (skins and look-and-feel settings): holds the chosen skin name only.
using System;
using System.ComponentModel;

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }
    public enum TouchUIMode { Default, True, False }

    public interface ISupportLookAndFeel
    {
        bool IgnoreChildren { get; }
        UserLookAndFeel LookAndFeel { get; }
    }

    public partial class UserLookAndFeel
    {
        public UserLookAndFeel() { }
        public UserLookAndFeel(object owner) { }
        public static UserLookAndFeel Default { get; } = new UserLookAndFeel();
        public UserLookAndFeel ActiveLookAndFeel { get { return UseDefaultLookAndFeel && this != Default ? Default : this; } }
        public string SkinName { get; set; } = "DevExpress Style";
        public string ActiveSkinName { get { return ActiveLookAndFeel.SkinName; } }
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
        public bool UseDefaultLookAndFeel { get; set; } = true;
        public string ActiveSvgPaletteName { get; set; }
        public event EventHandler StyleChanged;
        /// <summary>
        /// Only records the name and raises StyleChanged; no skin is loaded or painted, unlike
        /// DevExpress, which applies the skin to the controls.
        /// </summary>
        public void SetSkinStyle(string skinName) { SkinName = skinName; Style = LookAndFeelStyle.Skin; UseDefaultLookAndFeel = false; StyleChanged?.Invoke(this, EventArgs.Empty); }
        public void SetSkinStyle(string skinName, string paletteName) { SetSkinStyle(skinName); ActiveSvgPaletteName = paletteName; }
        public void Assign(UserLookAndFeel source) { SkinName = source.SkinName; Style = source.Style; UseDefaultLookAndFeel = source.UseDefaultLookAndFeel; }
    }

    public partial class DefaultLookAndFeel : Component
    {
        public DefaultLookAndFeel() { }
        public DefaultLookAndFeel(IContainer container) { container?.Add(this); }
        public UserLookAndFeel LookAndFeel { get { return UserLookAndFeel.Default; } }
    }

    public static partial class DXSkinColors
    {
        public static partial class IconColors
        {
            public static System.Drawing.Color White { get; } = System.Drawing.Color.White;
        }
    }
}
