// Stand-in additions for DevExpress.XtraGrid used by 013: column filter options and grouping, the data
// row count, detail views and the loading panel (nothing is drawn).
namespace DevExpress.XtraGrid.Columns
{
    public partial class OptionsColumnFilter
    {
        public bool AllowFilter { get; set; } = true;
    }

    public partial class GridColumn
    {
        public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
        public void Group() { GroupIndex = 0; }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public partial class GridView
    {
        public int DataRowCount { get { return RowCount; } }
        public DevExpress.XtraGrid.Views.Base.BaseView GetDetailView(int rowHandle, int relationIndex) { return detail?.MainView; }
        public DevExpress.XtraGrid.Columns.GridColumn AutoFillColumn { get; set; }
        public void ShowLoadingPanel() { }
        public void HideLoadingPanel() { }
    }
}
