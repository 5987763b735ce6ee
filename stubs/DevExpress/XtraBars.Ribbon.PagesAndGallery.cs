// Stand-in additions for DevExpress.XtraBars.Ribbon used by 013: page lookup by text and gallery options.
using System.Linq;

namespace DevExpress.XtraBars.Ribbon
{
    public partial class RibbonPageCollection
    {
        public RibbonPage GetPageByText(string text) { return this.FirstOrDefault(p => p.Text == text); }
    }
}

namespace DevExpress.XtraBars.Ribbon.Gallery
{
    public enum GalleryScrollMode { Smooth, ItemByItem }
}

namespace DevExpress.XtraBars.Ribbon.Gallery
{
    using DevExpress.XtraBars.Ribbon;
    public partial class BaseGallery
    {
        public bool FixedImageSize { get; set; } = true;
        public bool DrawImageBackground { get; set; } = true;
        public GalleryScrollMode ScrollMode { get; set; }
        public void SetItemCheck(GalleryItem item, bool check, bool uncheckOthers)
        {
            if (uncheckOthers) foreach (var g in Groups) foreach (var i in g.Items) if (i != item) i.Checked = false;
            SetItemCheck(item, check);
        }
    }
}
