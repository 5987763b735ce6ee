/*
 * Binds the ExportFilters print preview flag to a checkbox that has both a localized caption and
 * its own localized text. SetInternal and Apply copy the flag in each direction, and toggling
 * raises OnValueChanged with this editor as the Initiator.
 */
using DevExpress.XtraLayout.Utils;
using DevExpress.XtraEditors;
using System.Windows.Forms;
using Padding = DevExpress.XtraLayout.Utils.Padding;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewExportFiltersEditor : LabeledEditor {
        readonly CheckEdit exportFilters;

        public PrintPreviewExportFiltersEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogFiltersEditorCaption)) {
            this.exportFilters = CreateCheckEdit(value => OnValueChanged(new ExportDocumenInfoEventArgs() { Initiator = this }));
            exportFilters.Text = DashboardLocalizer.GetString(DashboardStringId.ExportDialogFiltersEditorText);
        }
        protected override Control Editor { get { return exportFilters; } }
        protected override Padding Padding { get { return new Padding(0, 0, 20, 2); } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            exportFilters.Checked = opts.PrintPreviewOptions.ExportFilters ;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.ExportFilters = exportFilters.Checked;
        }
    }
}
