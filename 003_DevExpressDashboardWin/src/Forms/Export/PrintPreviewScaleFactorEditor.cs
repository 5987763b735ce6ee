/*
 * Edits the print preview ScaleFactor with a spin edit. SetInternal loads the float factor, and
 * ValidateValue sets values that are not positive to 1 and values above 999 to 999. Apply writes
 * the spinner back as a float, or stores 1 when the spinner is disabled.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewScaleFactorEditor : LabeledEditor {
        readonly SpinEdit scaleFactorEdit;

        public PrintPreviewScaleFactorEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogDocumentScaleFactorEditorCaption)) {
            this.scaleFactorEdit = CreateSpinEdit(true, ValidateValue);
        }
        protected override Control Editor { get { return scaleFactorEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            // An explicit float-to-decimal conversion throws OverflowException for NaN, for
            // infinity, or for magnitudes beyond decimal's range.
            scaleFactorEdit.Value = (decimal)opts.PrintPreviewOptions.ScaleFactor;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.ScaleFactor = scaleFactorEdit.Enabled ? (float)scaleFactorEdit.Value : 1;
        }

        void ValidateValue(decimal editValue) {
            // The lower test is <= 0 rather than < 1, so fractions pass: 0.5 stays 0.5, while 0 or
            // -2 become 1.
            if(editValue <= 0) {
                scaleFactorEdit.EditValue = 1;
            }
            else if(editValue > 999) {
                scaleFactorEdit.EditValue = 999;
            }
        }
    }
}
