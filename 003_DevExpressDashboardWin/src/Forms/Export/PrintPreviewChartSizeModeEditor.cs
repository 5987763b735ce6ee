/*
 * Edits the chart size mode for print preview with a radio group offering AutoSize, StretchImage
 * and Zoom. SetInternal puts the stored enum straight into EditValue, and Apply unboxes EditValue
 * back to ChartExportSizeMode. The group's items must therefore hold boxed values of that enum.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewChartSizeModeEditor : LabeledEditor {
        readonly RadioGroup sizeModeEdit;

        public PrintPreviewChartSizeModeEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPrintPreviewSizeModeEditorCaption)) {
            // No change callback is passed here, unlike the checkbox editors that raise
            // OnValueChanged.
            this.sizeModeEdit = CreateRadioGroup(ChartExportSizeMode.AutoSize, ChartExportSizeMode.StretchImage, ChartExportSizeMode.Zoom);
        }
        protected override Control Editor { get { return sizeModeEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            sizeModeEdit.EditValue = opts.PrintPreviewOptions.ChartSizeMode;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.ChartSizeMode = (ChartExportSizeMode)sizeModeEdit.EditValue;
        }
    }
}
