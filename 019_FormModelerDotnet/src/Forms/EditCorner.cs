using System.Windows.Forms;
using DevExpress.XtraEditors;
using FormModeler_Dotnet.Resources;

namespace FormModeler_Dotnet
{
    /// <summary>
    /// Edits a corner's size text. Edit (OK), Next (Ignore), point select (Abort) and form edit (Retry)
    /// tell the host what to do next; result is the size as edited.
    /// </summary>
    public class EditCorner : XtraForm
    {
        public static EditCorner form;

        public static EditCorner GetInstance(int type, string size)
        {
            if (form == null)
            {
                form = new EditCorner(type, size);
                form.FormClosed += delegate { form = null; };
            }
            form.Activate();
            return form;
        }

        public string result = "";
        public string m_outpath;
        private readonly TextEdit te_size = new TextEdit { Name = "te_size", Width = 200 };

        public EditCorner(int type, string size)
        {
            te_size.Text = size;
            DialogLayout.Build(this, type == 0 ? StringResources.Inconner : StringResources.Outconner,
                new System.Windows.Forms.Control[] { new LabelControl { Text = StringResources.Attributes_Size }, te_size },
                (StringResources.OK, DialogResult.OK), ("Next", DialogResult.Ignore), (StringResources.pick_s_e_point, DialogResult.Abort),
                (StringResources.Form_Properties, DialogResult.Retry), (StringResources.Cancel, DialogResult.Cancel));
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            result = te_size.Text;
            base.OnFormClosing(e);
        }
    }
}
