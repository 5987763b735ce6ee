/*
 * Adjusts the DevExpress skins and supplies colors that depend on the active skin.
 * SetGlobalSkinModifications edits shared docking, tab and ribbon skin properties of the default
 * look and feel. The ribbon tab header offsets are chosen by the saved skin setting. The color
 * getters compare the current skin name with the dark skin name on every call. The two button
 * setters apply those colors to a button's normal, hovered and pressed states.
 */
using DevExpress.LookAndFeel;
using DevExpress.Skins;
using System.Drawing;
using DevExpress.XtraEditors;
using fvp3.Util;

namespace fvp3.Helper {
  class SkinHelper {
    /// <summary>
    /// Edits the skin objects obtained for UserLookAndFeel.Default rather than the properties of
    /// any single control.
    /// </summary>
    public static void SetGlobalSkinModifications() {
      //Docking
      var dockingSkin = DockingSkins.GetSkin(DevExpress.LookAndFeel.UserLookAndFeel.Default);
      dockingSkin.Properties["DocumentGroupRootMargin"] = 0;
      SkinElement groupElement = SkinManager.GetSkinElement(SkinProductId.Docking, UserLookAndFeel.Default, "DocumentGroupTabPane");
      groupElement.ContentMargins.Left = 0;
      groupElement.ContentMargins.Right = 0;
      groupElement.ContentMargins.Bottom = 0;
      groupElement.ContentMargins.Top = 1;

      //Tabs
      var tabSkin = TabSkins.GetSkin(DevExpress.LookAndFeel.UserLookAndFeel.Default);
      tabSkin.Properties["SelectedHeaderUpGrow"] = 0;
      tabSkin.Properties["RowIndentNear"] = 0;
      tabSkin.Properties["SelectedHeaderHGrow"] = 0;
      tabSkin.Properties["SelectedHeaderDownGrow"] = 3;
      tabSkin.Properties["HeaderDownGrow"] = 2;
      tabSkin.Properties["BorderToTabHeadersIndent"] = 0;

      //Ribbon
      var ribbonSkin = DevExpress.Skins.RibbonSkins.GetSkin(DevExpress.LookAndFeel.UserLookAndFeel.Default);
      ribbonSkin.Properties[RibbonSkins.OptOffice2010ApplicationButtonRightIndent] = 0;

      // Skin settings 0 and 1 each get their own ribbon tab header offsets, with nonzero values
      // scaled for DPI. Any other setting leaves those two properties as the skin defines them.
      if (Globals.GlobalSettings.Skin == 0) {
        ribbonSkin.Properties[RibbonSkins.OptTabHeaderRightXIndent] = DpiUtils.GetScaledDpiValue(-1);
        ribbonSkin.Properties[RibbonSkins.OptTabHeaderDownGrow] = DpiUtils.GetScaledDpiValue(2);
      } else if (Globals.GlobalSettings.Skin == 1) {
        ribbonSkin.Properties[RibbonSkins.OptTabHeaderRightXIndent] = 0;
        ribbonSkin.Properties[RibbonSkins.OptTabHeaderDownGrow] = DpiUtils.GetScaledDpiValue(3);
      }
    }

    public static string CurrentSkinName() {
      return UserLookAndFeel.Default.SkinName;
    }

    public static Color PrimaryColor() {
      // Any skin name other than the exact dark skin name, including an unknown one, gets the blue
      // palette.
      if (CurrentSkinName() == "FVP3 Dark") {
        return Globals.Grey5;
      }
      return Globals.Blue1;
    }

    public static Color PrimaryColorLight() {
      if (CurrentSkinName() == "FVP3 Dark") {
        return Globals.Grey3;
      }
      return Globals.Blue2;
    }

    public static Color AccentColor() {
      if (CurrentSkinName() == "FVP3 Dark") {
        return Globals.Grey2;
      }
      return Globals.Blue3;
    }

    //main blue color for hover highlights
    public static Color AccentHighlightColor() {
      if (CurrentSkinName() == "FVP3 Dark") {
        return Globals.Grey3;
      }
      return Globals.Blue4;
    }

    /// <summary>
    /// Pressed colors equal the normal ones, so only hovering changes the look. The colors are read
    /// when this runs, so after a skin switch a button keeps its old colors until this is called
    /// again.
    /// </summary>
    public static void SetPrimaryButtonColors(SimpleButton button) {
      button.Appearance.BackColor = SkinHelper.AccentColor();
      button.Appearance.BorderColor = SkinHelper.AccentColor();
      button.AppearanceHovered.BackColor = SkinHelper.AccentHighlightColor();
      button.AppearanceHovered.BorderColor = SkinHelper.AccentHighlightColor();
      button.AppearancePressed.BackColor = SkinHelper.AccentColor();
      button.AppearancePressed.BorderColor = SkinHelper.AccentColor();
    }

    //main green color for buttons
    public static Color GreenPrimaryColor() {
      if (CurrentSkinName() == "FVP3 Dark") {
        return Globals.DarkGreenPrimaryColor;
      }
      return Globals.GreenPrimaryColor;
    }

    public static Color GreenAccentColor() {
      if (CurrentSkinName() == "FVP3 Dark") {
        return Globals.DarkGreenAccentColor;
      }
      return Globals.GreenAccentColor;
    }

    public static void SetGreenButtonColors(SimpleButton button) {
      button.Appearance.BackColor = SkinHelper.GreenPrimaryColor();
      button.Appearance.BorderColor = SkinHelper.GreenPrimaryColor();
      button.AppearanceHovered.BackColor = SkinHelper.GreenAccentColor();
      button.AppearanceHovered.BorderColor = SkinHelper.GreenAccentColor();
      button.AppearancePressed.BackColor = SkinHelper.GreenPrimaryColor();
      button.AppearancePressed.BorderColor = SkinHelper.GreenPrimaryColor();
    }
  }
}
