// Stand-in additions for DevExpress.XtraVerticalGrid used by 013's query properties window: default
// editors per value type and the button display mode (kept, not drawn).
using System;
using System.Collections.Generic;

namespace DevExpress.XtraVerticalGrid
{
    public enum ShowButtonModeEnum { ShowForFocusedRow, ShowForFocusedCell, ShowAlways, ShowOnlyInEditor }

    public partial class PropertyGridControl
    {
        public List<Rows.DefaultEditor> DefaultEditors { get; } = new List<Rows.DefaultEditor>();
        public ShowButtonModeEnum ShowButtonMode { get; set; }
    }
}

namespace DevExpress.XtraVerticalGrid.Rows
{
    public partial class DefaultEditor
    {
        public DefaultEditor(Type editingType, DevExpress.XtraEditors.Repository.RepositoryItem editor) { EditingType = editingType; Editor = editor; }
        public Type EditingType { get; }
        public DevExpress.XtraEditors.Repository.RepositoryItem Editor { get; }
    }
}
