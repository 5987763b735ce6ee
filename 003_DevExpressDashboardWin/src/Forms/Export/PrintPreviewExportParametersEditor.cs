/*
 * Binds the ExportParameters print preview flag to a checkbox whose localized text is its visible
 * label, while the base caption is a single space. Toggling raises OnValueChanged with this editor
 * as the Initiator. SetInternal and Apply copy the flag into and out of the box.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

using DevExpress.DashboardCommon;
using DevExpress.DashboardCommon.Localization;
using DevExpress.DashboardCommon.Native;

namespace DevExpress.DashboardWin.Forms.Export {
    public class PrintPreviewExportParametersEditor : LabeledEditor {
        readonly CheckEdit exportParameters;

        public PrintPreviewExportParametersEditor() : base(" ") {
            this.exportParameters = CreateCheckEdit(value => OnValueChanged(new ExportDocumenInfoEventArgs() { Initiator = this }));
            exportParameters.Text = DashboardLocalizer.GetString(DashboardStringId.ExportDialogParametersEditorText);
        }
        
        protected override Control Editor { get { return exportParameters; } }
        /// <summary>
        /// Returns true, while the other editors here do not override this property.
        /// </summary>
        protected override bool CustomLayoutText { get { return true; } }

        protected override void SetInternal(ReportOptionsContainer opts) {
            exportParameters.Checked = opts.PrintPreviewOptions.ExportParameters;
        }
        public override void Apply(ReportOptionsContainer opts) {
            opts.PrintPreviewOptions.ExportParameters = exportParameters.Checked;
        }
    }
}
