// Stand-in for DevExpress.Skins (skin settings fvp3 adjusts): plain property bags.
using System.Collections.Generic;

namespace DevExpress.Skins
{
    public enum SkinProductId { Common, Ribbon, Tab, Docking }

    public partial class Skin
    {
        public Dictionary<string, object> Properties { get; } = new Dictionary<string, object>();
    }

    public partial class SkinManager
    {
        public static SkinElement GetSkinElement(SkinProductId product, object provider, string elementName)
        {
            return new SkinElement();
        }
    }

    public partial class DockingSkins
    {
        public static Skin GetSkin(object provider) { return new Skin(); }
    }

    public partial class RibbonSkins
    {
        public const string OptOffice2010ApplicationButtonRightIndent = "Office2010ApplicationButtonRightIndent";
        public const string OptTabHeaderRightXIndent = "TabHeaderRightXIndent";
        public const string OptTabHeaderDownGrow = "TabHeaderDownGrow";
    }
}
