/*
 * Binds the grid fit-to-page-width print preview option to a checkbox under a localized caption.
 * SetInternal loads GridFitToPageWidth into the box and Apply stores the checked state back. Each
 * toggle raises OnValueChanged with this editor as the Initiator.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewFitToPageWidthEditor : LabeledEditor {
        readonly CheckEdit fitToPageWidthEdit;

        public PrintPreviewFitToPageWidthEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogGridFitToPageWidthEditorCaption)) {
            this.fitToPageWidthEdit = CreateCheckEdit(value => OnValueChanged(new ExportDocumenInfoEventArgs() { Initiator = this }));
        }
        protected override Control Editor { get { return fitToPageWidthEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            fitToPageWidthEdit.Checked = opts.PrintPreviewOptions.GridFitToPageWidth;
        }
        /// <summary>
        /// Apply reads the box at call time, so a value loaded by SetInternal and never touched is
        /// written back unchanged.
        /// </summary>
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.GridFitToPageWidth = fitToPageWidthEdit.Checked;
        }
    }
}
