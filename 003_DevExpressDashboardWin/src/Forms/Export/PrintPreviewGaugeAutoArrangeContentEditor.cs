/*
 * Binds the gauge auto-arrange-content print preview flag to a checkbox. It uses the same caption
 * string as the card and pie editors; only the options property read in SetInternal and written in
 * Apply differs. Each toggle raises OnValueChanged with this editor as the Initiator.
 */
using DevExpress.XtraEditors;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;
using System.Windows.Forms;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewGaugeAutoArrangeContentEditor : LabeledEditor {
        readonly CheckEdit autoArrangeContentEdit;

        public PrintPreviewGaugeAutoArrangeContentEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPrintPreviewAutoArrangeContentEditorCaption)) {
            // Passing this as the Initiator keeps the event distinct from those of the card and
            // pie editors, which show the same caption.
            this.autoArrangeContentEdit = CreateCheckEdit(value => OnValueChanged(new ExportDocumenInfoEventArgs() { Initiator = this }));
        }
        protected override Control Editor { get { return autoArrangeContentEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            autoArrangeContentEdit.Checked = opts.PrintPreviewOptions.GaugeAutoArrangeContent;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.GaugeAutoArrangeContent = autoArrangeContentEdit.Checked;
        }
    }
}
