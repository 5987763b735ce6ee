/*
 * Binds PivotPrintHeadersOnEveryPage in the print preview options to a checkbox under a localized
 * caption. SetInternal copies the stored flag into the box, and Apply copies the checked state
 * back.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewPivotPrintHeadersOnEveryPageEditor : LabeledEditor {
        readonly CheckEdit printHeadersOnEveryPageEdit;

        public PrintPreviewPivotPrintHeadersOnEveryPageEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPivotHeadersVisibilityEditorCaption)) {
            // No callback is passed, so unlike the other checkbox editors here, toggling this box
            // raises no OnValueChanged from this class.
            this.printHeadersOnEveryPageEdit = CreateCheckEdit();
        }
        protected override Control Editor { get { return this.printHeadersOnEveryPageEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            printHeadersOnEveryPageEdit.Checked = opts.PrintPreviewOptions.PivotPrintHeadersOnEveryPage;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.PivotPrintHeadersOnEveryPage = printHeadersOnEveryPageEdit.Checked;
        }
    }
}
