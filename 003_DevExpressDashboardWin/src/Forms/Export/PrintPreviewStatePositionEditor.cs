/*
 * Edits where the dashboard state is placed in print preview, offering None and NewPage in a combo
 * box. SetInternal wraps the stored DashboardStatePosition in a ComboBoxItem via
 * ComboBoxRadioGroupItemsHelper. Apply casts SelectedItem to ComboBoxItem and unboxes its Value.
 * No change callback is passed, so selections raise no OnValueChanged here.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewStatePositionEditor : LabeledEditor {
        readonly ComboBoxEdit statePositionEdit;

        public PrintPreviewStatePositionEditor() : base(DashboardLocalizer.GetString(DashboardStringId.ExportDialogStatePositionEditorCaption)) {
            this.statePositionEdit = CreateComboBoxEdit(DashboardStateExportPosition.None, DashboardStateExportPosition.NewPage);
        }
        protected override Control Editor { get { return statePositionEdit; } }
        protected override void SetInternal(ReportOptionsContainer opts) {
            statePositionEdit.EditValue = ComboBoxRadioGroupItemsHelper.CreateComboBoxItem(opts.PrintPreviewOptions.DashboardStatePosition);
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.DashboardStatePosition = (DashboardStateExportPosition)((ComboBoxItem)statePositionEdit.SelectedItem).Value;
        }
    }
}
