/*
 * Maintains login records through _Usuario: save, delete, and a lookup in the Consultas modal over
 * the user list. The lookup works by polling. TolPesquisar clears RetornoConsulta, stores the list
 * in the session Comunicacao and enables Timer1. Each tick checks whether Consultas has written a
 * choice; when it has, the tick loads that user, fills the boxes and clears the value. ViewState
 * keeps the loaded login and stored password, so saving an untouched password does not hash the
 * stored value again.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using WsPBM.Gerenciadores;

namespace WsPBM
{
    public partial class WebCadLogin : System.Web.UI.Page
    {
        readonly _Usuario _usuario;

        public WebCadLogin()
        {
            _usuario = new _Usuario();
        }

        protected void Page_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Returns the SHA-1 digest of the UTF-8 bytes as uppercase hex pairs joined by hyphens.
        /// The 20 digest bytes give a 59-character string of the form 0F-3A-...
        /// </summary>
        private string Criptografar(string Senha)
        {
            System.Security.Cryptography.SHA1 sha;
            sha = new System.Security.Cryptography.SHA1Managed();
            byte[] data;
            byte[] buffer = System.Text.Encoding.UTF8.GetBytes(Senha);
            data = sha.ComputeHash(buffer);
            return BitConverter.ToString(data);


        }
        
        protected void TolGravar_Click(object sender, ImageClickEventArgs e)
        {
            // The stored password only counts while the box still holds the login that was loaded;
            // otherwise senhaGravada is null.
            string senhaGravada = Convert.ToString(ViewState["UsrGravado"]) == txtUsr.Text ? ViewState["SenhaGravada"] as string : null;
            // Example: load user x with stored value H. Saving with the password box still holding
            // H writes H unchanged, while typing p writes Criptografar(p).
            _usuario.GravaUsr(txtUsr.Text, senhaGravada != null && txtSenha.Text == senhaGravada ? senhaGravada : Criptografar(txtSenha.Text));
            Limpar();
        }

        protected void TolExcluir_Click(object sender, ImageClickEventArgs e)
        {
            _usuario.DeletaUsr(txtUsr.Text);
            Limpar();
        }

        protected void TolPesquisar_Click(object sender, ImageClickEventArgs e)
        {
            UpdatePanel1.Update();
            ((Comunicacao)Session["Comunicacao"]).RetornoConsulta = null;

            // The timer polls for the modal's answer and is switched off by the first tick that
            // finds one.
            Timer1.Enabled = true;

            ((Comunicacao)Session["Comunicacao"]).ReadConsulta = _usuario.ListarUsuarios();
            ((Comunicacao)Session["Comunicacao"]).SourceMenber = "Login";
            ScriptManager.RegisterStartupScript(this, GetType(),
                "Ok",
                "AbrirModal();",
                 true);
        }

        private void Limpar()
        {
            txtUsr.Text = "";
            txtSenha.Text = "";
            // Removing the remembered pair makes the next save hash whatever is typed.
            ViewState.Remove("UsrGravado");
            ViewState.Remove("SenhaGravada");
        }

        protected void Timer1_Tick(object sender, EventArgs e)
        {
            if (((Comunicacao)Session["Comunicacao"]).RetornoConsulta != null)
            {
                Timer1.Enabled = false;
                string senha;
                _usuario.BuscaUsr(Convert.ToString(((Comunicacao)Session["Comunicacao"]).RetornoConsulta), out senha);
                txtUsr.Text = Convert.ToString(((Comunicacao)Session["Comunicacao"]).RetornoConsulta);
                txtSenha.Text = senha;
                // These remembered values let TolGravar_Click tell an untouched password from a
                // new one.
                ViewState["UsrGravado"] = txtUsr.Text;
                ViewState["SenhaGravada"] = senha;
                ((Comunicacao)Session["Comunicacao"]).RetornoConsulta = null;
            }
        }

        protected void tolSair_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("Default.aspx");
        }
    }
}
