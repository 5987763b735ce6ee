using System.Windows.Forms;
using DevExpress.XtraEditors;
using FormModeler_Dotnet.Resources;

namespace FormModeler_Dotnet
{
    /// <summary>
    /// Edits a formwork's size text. Edit (OK), Next (Ignore) and point select (Abort) tell the host
    /// what to do next; result is the size as edited.
    /// </summary>
    public class EditFormwork : XtraForm
    {
        public static EditFormwork form;

        public static EditFormwork GetInstance(int type, string size)
        {
            if (form == null)
            {
                form = new EditFormwork(type, size);
                form.FormClosed += delegate { form = null; };
            }
            form.Activate();
            return form;
        }

        public string result = "";
        private readonly TextEdit te_size = new TextEdit { Name = "te_size", Width = 200 };

        public EditFormwork(int type, string size)
        {
            te_size.Text = size;
            DialogLayout.Build(this, StringResources.Form_Properties,
                new System.Windows.Forms.Control[] { new LabelControl { Text = StringResources.Attributes_Size }, te_size },
                (StringResources.OK, DialogResult.OK), ("Next", DialogResult.Ignore), (StringResources.pick_s_e_point, DialogResult.Abort),
                (StringResources.Cancel, DialogResult.Cancel));
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            result = te_size.Text;
            base.OnFormClosing(e);
        }
    }
}
