/*
 * Binds the card auto-arrange-content print preview flag to a checkbox under a localized caption.
 * SetInternal copies the flag into the box and Apply copies the checked state back. Each toggle
 * raises OnValueChanged, naming this editor as the Initiator.
 */
using DevExpress.XtraEditors;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;
using System.Windows.Forms;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewCardAutoArrangeContentEditor : LabeledEditor {
        readonly CheckEdit autoArrangeContentEdit;

        public PrintPreviewCardAutoArrangeContentEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPrintPreviewAutoArrangeContentEditorCaption)) {
            // The lambda ignores the new value, so only the event and its Initiator carry
            // information.
            this.autoArrangeContentEdit = CreateCheckEdit(value => OnValueChanged(new ExportDocumenInfoEventArgs() { Initiator = this }));
        }
        protected override Control Editor { get { return autoArrangeContentEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            autoArrangeContentEdit.Checked = opts.PrintPreviewOptions.CardAutoArrangeContent;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.CardAutoArrangeContent = autoArrangeContentEdit.Checked;
        }
    }
}
