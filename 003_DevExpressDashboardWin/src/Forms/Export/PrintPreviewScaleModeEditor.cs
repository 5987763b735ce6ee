/*
 * Edits the print preview DocumentScaleMode with a combo box listing Default, FitToPageWidth and
 * UseScaleFactor. SetInternal wraps the stored mode in a ComboBoxItem through
 * ComboBoxRadioGroupItemsHelper. Apply reads the selected ComboBoxItem's Value back into the enum.
 * Each selection change raises OnValueChanged with this editor as the Initiator.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewScaleModeEditor : LabeledEditor {
        readonly ComboBoxEdit scaleModeEdit;

        public PrintPreviewScaleModeEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogDocumentScaleModeEditorCaption)) {
            this.scaleModeEdit = CreateComboBoxEdit(new DashboardExportDocumentScaleMode[] { DashboardExportDocumentScaleMode.Default, DashboardExportDocumentScaleMode.FitToPageWidth, DashboardExportDocumentScaleMode.UseScaleFactor }, value => OnValueChanged(new ExportDocumenInfoEventArgs() { Initiator = this }));
        }
        protected override Control Editor { get { return scaleModeEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            scaleModeEdit.EditValue = ComboBoxRadioGroupItemsHelper.CreateComboBoxItem(opts.PrintPreviewOptions.DocumentScaleMode);
        }
        public override void Apply(ReportOptionsContainer opts) {
            // With nothing selected, Apply returns early and the options keep their previous
            // DocumentScaleMode.
            if(scaleModeEdit.SelectedItem == null)
                return;
            opts.PrintPreviewOptions.DocumentScaleMode = (DashboardExportDocumentScaleMode)((ComboBoxItem)scaleModeEdit.SelectedItem).Value;
        }
    }
}
