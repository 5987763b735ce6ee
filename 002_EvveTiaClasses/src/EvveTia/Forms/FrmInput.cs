/*
 * Shows a single-line prompt whose text the caller sets through SetarMensagem. Enter stores the
 * typed text in Retorno and Escape stores an empty string, and both close the form.
 */
using System;
using System.Windows.Forms;

namespace EvveTia.Forms
{
    public partial class FrmInput : DevExpress.XtraEditors.XtraForm
    {
        public string Retorno { get; set; }

        public FrmInput()
        {
            InitializeComponent();
        }

        public void SetarMensagem(string Msg)
        {
            lblMensagem.Text = Msg;
        }

        private void FrmInput_Load(object sender, EventArgs e)
        {
            // Focusing on load lets the user type at once.
            txtResposta.Focus();
        }

        private void txtResposta_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (Convert.ToInt32(e.KeyChar) == 13)
            {
                Retorno = txtResposta.Text;
                Close();
            }

            if (Convert.ToInt32(e.KeyChar) == 27)
            {
                Retorno = string.Empty;
                Close();
            }
        }
    }
}
