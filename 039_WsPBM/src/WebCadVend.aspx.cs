/*
 * Maintains seller records through _Usuario, keyed by the CPF box, with save, delete and the same
 * polling lookup as the login page. TolPesquisar clears RetornoConsulta, stores the seller list
 * with NomeVendedor as the filter column, enables Timer1 and opens the modal. Timer1_Tick waits
 * until a value appears, fills CPF, name and password from BuscaVendedor, then stops the timer and
 * clears the value. Unlike the login page, the password box goes to GravaVendedor exactly as
 * typed.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using WsPBM.Gerenciadores;
namespace WsPBM
{
    public partial class WebCadVend : System.Web.UI.Page
    {
        readonly _Usuario _usuario;

        protected WebCadVend()
        {
            _usuario = new _Usuario();
        }

        protected void Page_Load(object sender, EventArgs e)
        {

        }

        protected void TolPesquisar_Click(object sender, ImageClickEventArgs e)
        {
            UpdatePanel1.Update();
            ((Comunicacao)Session["Comunicacao"]).RetornoConsulta = null;

            // The timer is enabled in the same response that opens the modal, so polling starts at
            // once.
            Timer1.Enabled = true;

            ((Comunicacao)Session["Comunicacao"]).ReadConsulta = _usuario.ListarVendedores();
            ((Comunicacao)Session["Comunicacao"]).SourceMenber = "NomeVendedor";
            ScriptManager.RegisterStartupScript(this, GetType(),
                "Ok",
                "AbrirModal();",
                 true);
        }

        protected void TolGravar_Click(object sender, ImageClickEventArgs e)
        {
            _usuario.GravaVendedor(txtCpf.Text, txtNome.Text, txtSenha.Text);
            Limpar();
        }

        protected void TolExcluir_Click(object sender, ImageClickEventArgs e)
        {
            _usuario.DeletaVendedor(txtCpf.Text);
            Limpar();
        }

        protected void tolSair_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("Default.aspx");
        }

        private void Limpar()
        {
            txtCpf.Text = "";
            txtNome.Text = "";
            txtSenha.Text = "";
        }

        protected void Timer1_Tick(object sender, EventArgs e)
        {
            // Null means the modal has not answered yet, so the timer keeps running.
            if (((Comunicacao)Session["Comunicacao"]).RetornoConsulta != null)
            {
                Timer1.Enabled = false;
                string Nome;
                string Senha;
                _usuario.BuscaVendedor(Convert.ToString(((Comunicacao)Session["Comunicacao"]).RetornoConsulta), out Nome, out Senha);
                // The returned value is used as the CPF, both as BuscaVendedor's key and as the
                // box text.
                txtCpf.Text = Convert.ToString(((Comunicacao)Session["Comunicacao"]).RetornoConsulta);
                txtNome.Text = Nome;
                txtSenha.Text = Senha;
                ((Comunicacao)Session["Comunicacao"]).RetornoConsulta = null;
            }
        }


    }
}
