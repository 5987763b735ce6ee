/*
 * Maintains login accounts. The search modal fills the shared Comunicacao, Timer1 copies the
 * chosen login into the form, and the buttons create or delete the account named in txtUsr. Saving
 * requires both boxes to be filled and stores the login with the SHA-1 text of the password and
 * the flag "A". Both save and delete clear the form afterwards.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Security.Cryptography;
using System.Web.UI.WebControls;
using WebConvenio.Classes;
using System.Drawing;

namespace WebConvenio.Telas
{
    public partial class WebCadLogin : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Hashes the same way as the password-change page: the 20-byte SHA-1 of the UTF-8
        /// password, written as hyphen-joined uppercase hex.
        /// </summary>
        private string Criptografar(string Senha)
        {
            SHA1 sha1 = new SHA1Managed();
            byte[] _bytes ;
            byte[] encodedBytes = System.Text.Encoding.UTF8.GetBytes(Senha);
            _bytes = sha1.ComputeHash(encodedBytes);
            return BitConverter.ToString(_bytes);
        }

        private void Limpar()
        {
            txtUsr.Text = "";
            txtSenha.Text = "";
        }
       
        /// <summary>
        /// Once RetornoConsulta holds a value, the timer stops and the login is shown with an empty
        /// password box. RetornoConsulta is then reset so later ticks don't reuse it.
        /// </summary>
        protected void Timer1_Tick(object sender, EventArgs e)
        {
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            if (comunicacao.RetornoConsulta == null) { return; }
            Timer1.Enabled = false;
            txtUsr.Text = Convert.ToString(comunicacao.RetornoConsulta);
            txtSenha.Text = "";
            comunicacao.RetornoConsulta = null;

        }

        /// <summary>
        /// Both boxes are checked before returning, so every empty box gets a red border even when
        /// the other box also failed.
        /// </summary>
        private bool validador()
        {
            txtSenha.BorderColor = string.IsNullOrEmpty(txtSenha.Text.Trim()) ? Color.Red : Color.Empty;
            txtUsr.BorderColor = string.IsNullOrEmpty(txtUsr.Text.Trim()) ? Color.Red : Color.Empty;
            return txtSenha.BorderColor != Color.Red && txtUsr.BorderColor != Color.Red;
          
        }

        protected void BtnGravar_Click(object sender, EventArgs e)
        {
            if (!validador()) { return; }
            HttpContextHelper.DAL.Usuario.CadastraUsr(txtUsr.Text, Criptografar(txtSenha.Text),"A");
            Limpar();
        }

        protected void BtnExcluir_Click(object sender, EventArgs e)
        {
            HttpContextHelper.DAL.Usuario.Deletar(txtUsr.Text);
            Limpar();
        }

        protected void BtnPesquisar_Click(object sender, EventArgs e)
        {
            UpdatePanel1.Update();
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            comunicacao.RetornoConsulta = null;
            Timer1.Enabled = true;
            comunicacao.ReadConsulta = HttpContextHelper.DAL.Usuario.Listar();
            comunicacao.SourceMenber = "Login";
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirModal();", true);
        }

        protected void BtnSair_Click(object sender, EventArgs e)
        {
            Response.Redirect("~/Default.aspx");
        }
              
    }
}
