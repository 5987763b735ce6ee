/*
 * Lets an administrator pick an existing login and overwrite its password. The search button fills
 * the shared Comunicacao with the user list keyed on the Login column, opens the client modal and
 * starts Timer1. Each tick then polls RetornoConsulta and, once it holds a value, copies it into
 * txtUsr. Saving hashes txtSenha and passes it with that login to AlterarSenhaForc.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using WebConvenio.Classes;
using System.Security.Cryptography;

namespace WebConvenio.Adm
{
    public partial class WebAltSenha : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

        }

        protected void TolPesquisar_Click(object sender, ImageClickEventArgs e)
        {
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            UpdatePanel1.Update();
            comunicacao.RetornoConsulta = null;
            Timer1.Enabled = true;
            comunicacao.ReadConsulta = HttpContextHelper.DAL.Usuario.Listar();
            comunicacao.SourceMenber = "Login";
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirModal();", true);

        }
        /// <summary>
        /// Returns the SHA-1 of the password's UTF-8 bytes as BitConverter text: the 20 bytes
        /// become uppercase hex pairs joined by hyphens, 59 characters in all.
        /// </summary>
        private string Criptografar(string Senha)
        {
            SHA1 sha1 = new SHA1Managed();
            byte[] _bytes ;
            byte[] encodedBytes = System.Text.Encoding.UTF8.GetBytes(Senha);
            _bytes = sha1.ComputeHash(encodedBytes);
            return BitConverter.ToString(_bytes);
        }
        protected void Timer1_Tick(object sender, EventArgs e)
        {
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            if (comunicacao.RetornoConsulta == null) { return; }
            Timer1.Enabled = false;
            txtUsr.Text = Convert.ToString(comunicacao.RetornoConsulta);
           
        }

        protected void TolGravar_Click(object sender, ImageClickEventArgs e)
        {            
            HttpContextHelper.DAL.Usuario.AlterarSenhaForc(txtUsr.Text, Criptografar(txtSenha.Text));
        }

        protected void TolExcluir_Click(object sender, ImageClickEventArgs e)
        {

        }

       
        
    }
}
