/*
 * Offers a width and a height from fixed lists, preselected from saved combo indices, and turns
 * the choice into a size string when the dialog closes. GetInstance keeps at most one instance
 * through the static field. The FormClosed handler clears that field, so the next call builds a
 * fresh dialog with the current settings.
 */
using System.Windows.Forms;
using DevExpress.XtraEditors;
using FormModeler_Dotnet.Properties;
using FormModeler_Dotnet.Resources;

namespace FormModeler_Dotnet
{
    /// <summary>Picks one euro form size, starting from the saved defaults; result is "W{width}*H{height}".</summary>
    public class EUROSelectForm : XtraForm
    {
        public static EUROSelectForm form;

        public static EUROSelectForm GetInstance()
        {
            if (form == null)
            {
                form = new EUROSelectForm();
                form.FormClosed += delegate { form = null; };
            }
            form.Activate();
            return form;
        }

        public string result = "";
        private readonly ComboBoxEdit cb_width = new ComboBoxEdit();
        private readonly ComboBoxEdit cb_height = new ComboBoxEdit();

        public EUROSelectForm()
        {
            Name = "EUROForm";
            cb_width.Properties.Items.AddRange(new object[] { "150", "200", "250", "300", "350", "400", "450", "500", "600" });
            cb_height.Properties.Items.AddRange(new object[] { "600", "900", "1200" });
            // The saved values are indices into the lists above, so the defaults 8 and 2 open the
            // dialog at width 600 and height 1200.
            cb_width.SelectedIndex = Settings.Default.EuroWidth;
            cb_height.SelectedIndex = Settings.Default.EuroHeight;
            DialogLayout.Build(this, StringResources.Euro_Form,
                new System.Windows.Forms.Control[] { new LabelControl { Text = StringResources.Width }, cb_width, new LabelControl { Text = StringResources.Height }, cb_height },
                (StringResources.OK, DialogResult.OK), (StringResources.Cancel, DialogResult.Cancel));
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Runs on every close, Cancel included, so callers must check DialogResult before
            // trusting result; widths 600 and 1200 give "W600*H1200".
            result = "W" + cb_width.Text + "*H" + cb_height.Text;
            base.OnFormClosing(e);
        }
    }
}
