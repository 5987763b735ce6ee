/*
 * Edits the print preview AutoFitPageCount option through a spin edit under a localized caption.
 * SetInternal loads the stored count into the spinner, ValidateValue pulls typed values back into
 * 1 to 999, and Apply writes the spinner back to the options. When the spinner is disabled, Apply
 * stores 1.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewAutoFitPageCountEditor : LabeledEditor {
        readonly SpinEdit autoFitPageCountEdit;

        public PrintPreviewAutoFitPageCountEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogDocumentAutoFitPageCountEditorCaption)) {
            this.autoFitPageCountEdit = CreateSpinEdit(false, ValidateValue);
        }
        protected override Control Editor { get { return autoFitPageCountEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            autoFitPageCountEdit.Value = (decimal)opts.PrintPreviewOptions.AutoFitPageCount;
        }
        public override void Apply(ReportOptionsContainer opts) {
            // The decimal-to-int cast truncates, so a spinner value of 2.9 is stored as 2.
            opts.PrintPreviewOptions.AutoFitPageCount = autoFitPageCountEdit.Enabled ? (int)autoFitPageCountEdit.Value : 1;
        }

        void ValidateValue(decimal editValue) {
            // Out-of-range values are replaced, not rejected: 0 becomes 1 and 1500 becomes 999,
            // while 1 through 999 pass unchanged.
            if(editValue < 1) {
                autoFitPageCountEdit.EditValue = 1;
            }
            else if(editValue > 999) {
                autoFitPageCountEdit.EditValue = 999;
            }
        }
    }
}
