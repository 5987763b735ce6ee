/*
 * Binds the pie auto-arrange-content print preview flag to a checkbox captioned with the same
 * localized string as the card and gauge editors. SetInternal reads PieAutoArrangeContent into the
 * box and Apply writes the checked state back. A toggle raises OnValueChanged, naming this editor
 * as the Initiator.
 */
using DevExpress.XtraEditors;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;
using System.Windows.Forms;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewPieAutoArrangeContentEditor : LabeledEditor {
        readonly CheckEdit autoArrangeContentEdit;

        public PrintPreviewPieAutoArrangeContentEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogPrintPreviewAutoArrangeContentEditorCaption)) {
            this.autoArrangeContentEdit = CreateCheckEdit(value => OnValueChanged(new ExportDocumenInfoEventArgs() { Initiator = this }));
        }
        protected override Control Editor { get { return autoArrangeContentEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            autoArrangeContentEdit.Checked = opts.PrintPreviewOptions.PieAutoArrangeContent;
        }
        public override void Apply(ReportOptionsContainer opts) {
            // Only PieAutoArrangeContent is written; the card and gauge flags are left as they
            // are.
            opts.PrintPreviewOptions.PieAutoArrangeContent = autoArrangeContentEdit.Checked;
        }
    }
}
