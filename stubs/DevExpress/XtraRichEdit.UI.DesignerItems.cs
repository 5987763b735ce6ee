// Stand-in additions for DevExpress.XtraRichEdit.UI items of 013's frmDashboardEdit designer that no
// other file gives a base: each derives from the nearest plain bar item.
namespace DevExpress.XtraRichEdit.UI
{
    public partial class ChangeFloatingObjectOutlineWeightItem : DevExpress.XtraBars.BarEditItem { }
    public partial class ChangeFloatingObjectTextWrapTypeItem : DevExpress.XtraBars.BarSubItem { }
    public partial class ChangeTableBorderLineStyleItem : DevExpress.XtraBars.BarEditItem { }
    public partial class ChangeTableBorderLineWeightItem : DevExpress.XtraBars.BarEditItem { }
    public partial class ChangeTableBordersItem : DevExpress.XtraBars.BarSubItem { }
    public partial class DeleteTableElementsItem : DevExpress.XtraBars.BarSubItem { }
    public partial class GalleryChangeTableStyleItem : DevExpress.XtraBars.RibbonGalleryBarItem { }
    public partial class SelectTableElementsItem : DevExpress.XtraBars.BarSubItem { }
    public partial class ToggleBandedColumnsItem : DevExpress.XtraBars.BarCheckItem { }
    public partial class ToggleTableAutoFitItem : DevExpress.XtraBars.BarSubItem { }
}

namespace DevExpress.XtraBars.Ribbon
{
    public partial class ReduceOperation
    {
        public string GroupName { get; set; }
        public int ItemLinkIndex { get; set; }
        public int ItemLinksCount { get; set; }
    }
}
