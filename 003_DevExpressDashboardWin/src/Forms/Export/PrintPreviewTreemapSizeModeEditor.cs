/*
 * Edits the treemap size mode for print preview with a radio group offering AutoFit and Zoom.
 * SetInternal puts the stored TreemapExportSizeMode into EditValue, and Apply unboxes it back, so
 * EditValue must hold that enum type when Apply is called. No change callback is wired.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewTreemapSizeModeEditor : LabeledEditor {
        readonly RadioGroup sizeModeEdit;

        public PrintPreviewTreemapSizeModeEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPrintPreviewSizeModeEditorCaption)) {
            this.sizeModeEdit = CreateRadioGroup(TreemapExportSizeMode.AutoFit, TreemapExportSizeMode.Zoom);
        }
        protected override Control Editor { get { return sizeModeEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            sizeModeEdit.EditValue = opts.PrintPreviewOptions.TreemapSizeMode;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.TreemapSizeMode = (TreemapExportSizeMode)sizeModeEdit.EditValue;
        }
    }
}
