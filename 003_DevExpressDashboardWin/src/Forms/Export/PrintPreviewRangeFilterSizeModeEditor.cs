/*
 * Edits the range filter size mode for print preview with a radio group offering AutoFit,
 * StretchImage and Zoom. SetInternal writes the stored RangeFilterExportSizeMode to EditValue, and
 * Apply unboxes it back. A null or differently typed EditValue would make that cast throw.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewRangeFilterSizeModeEditor : LabeledEditor {
        readonly RadioGroup sizeModeEdit;

        public PrintPreviewRangeFilterSizeModeEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPrintPreviewSizeModeEditorCaption)) {
            // AutoFit stands here where the chart editor lists AutoSize, because the two values
            // belong to different enums.
            this.sizeModeEdit = CreateRadioGroup(RangeFilterExportSizeMode.AutoFit, RangeFilterExportSizeMode.StretchImage, RangeFilterExportSizeMode.Zoom);
        }
        protected override Control Editor { get { return sizeModeEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            sizeModeEdit.EditValue = opts.PrintPreviewOptions.RangeFilterSizeMode;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.RangeFilterSizeMode = (RangeFilterExportSizeMode)sizeModeEdit.EditValue;
        }
    }
}
