/*
 * Asks for one line of pattern text and keeps it when the dialog closes. GetInstance returns the
 * open dialog if there is one and otherwise builds a new one. The FormClosed handler clears the
 * static field, so a later call starts fresh.
 */
using System.Windows.Forms;
using DevExpress.XtraEditors;
using FormModeler_Dotnet.Resources;

namespace FormModeler_Dotnet
{
    /// <summary>Takes the inner surface pattern as typed (e.g. "600,600,300"); m_result is that text.</summary>
    public class PatternSettingForm : XtraForm
    {
        public static PatternSettingForm form;

        public static PatternSettingForm GetInstance()
        {
            if (form == null)
            {
                form = new PatternSettingForm();
                form.FormClosed += delegate { form = null; };
            }
            form.Activate();
            return form;
        }

        public string m_result = "";
        private readonly TextEdit te_pattern = new TextEdit { Name = "te_pattern", Width = 200 };

        public PatternSettingForm()
        {
            DialogLayout.Build(this, StringResources.PatternSetting,
                new System.Windows.Forms.Control[] { new LabelControl { Text = StringResources.Inner_Surface_Pattern }, te_pattern },
                (StringResources.OK, DialogResult.OK), (StringResources.Cancel, DialogResult.Cancel));
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Copied on every close, whichever button was used, and neither parsed nor checked
            // here; callers read DialogResult to tell OK from Cancel.
            m_result = te_pattern.Text;
            base.OnFormClosing(e);
        }
    }
}
