/*
 * Edits the map size mode for print preview with a radio group offering only AutoSize and Zoom.
 * SetInternal places the stored MapExportSizeMode in EditValue, and Apply unboxes EditValue back.
 * EditValue must therefore hold a boxed value of that enum when Apply runs.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewMapSizeModeEditor : LabeledEditor {
        readonly RadioGroup sizeModeEdit;

        /// <summary>
        /// The caption string is the same one used by the chart, range filter and treemap size mode
        /// editors.
        /// </summary>
        public PrintPreviewMapSizeModeEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPrintPreviewSizeModeEditorCaption)) {
            this.sizeModeEdit = CreateRadioGroup(MapExportSizeMode.AutoSize, MapExportSizeMode.Zoom);
        }
        protected override Control Editor { get { return sizeModeEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            sizeModeEdit.EditValue = opts.PrintPreviewOptions.MapSizeMode;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.MapSizeMode = (MapExportSizeMode)sizeModeEdit.EditValue;
        }
    }
}
