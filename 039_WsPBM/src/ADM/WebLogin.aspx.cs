/*
 * Signs a user in. The first load lists logins whose Tipo is G or A, and the button checks the
 * selected login against the SHA1 hash of the uppercased password. On a match it stores Tipo,
 * Valido and Login in session and redirects to WebGerente.aspx; otherwise it shows "Senha
 * Incorreta".
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using WsPBM.Gerenciadores;



using System.Data.OleDb;


using System.Security.Cryptography;



namespace WsPBM.ADM
{
    public partial class WebLogin : System.Web.UI.Page
    {

        private _Persistencia _persistencia;
        public WebLogin()
        {
            _persistencia = new _Persistencia();
        }


        protected void Page_Load(object sender, EventArgs e)
        {


            try
            {

                if (!IsPostBack)
                {
                    Session["Valido"] = false;
                    Cmbusuario.DataTextField = "Login";
                    Cmbusuario.DataSource = _persistencia.ExeculteReader("Select login from DETNEW..Usuario where Tipo IN('G','A') order by login");
                    // DataBind consumes the whole reader, which is then closed through the
                    // DataSource cast.
                    Cmbusuario.DataBind();
                    ((OleDbDataReader)Cmbusuario.DataSource).Close();
                }

            }
            catch (Exception)
            {
                // Any failure while loading just leaves Valido false, and the list may stay
                // unbound.
                Session["Valido"] = false;

            }


        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            // Uppercasing before hashing makes the password case-insensitive, so "abc" and "ABC"
            // produce the same hash.
            string Tipo = Convert.ToString(_persistencia.ExeculteScalar("Select Tipo from DETNEW..Usuario where login ='" + Cmbusuario.Text.Replace("'", "''") + "' AND Senha ='" + Statica.CriptografarSHA1(txtSenha.Text.ToUpper()) + "'"));

            if (string.IsNullOrEmpty(Tipo))
            {

                Session["Valido"] = false;

            }
            else
            {

                Session["Tipo"] = Tipo;
                Session["Valido"] = true;


            }

            if (!(Convert.ToBoolean(Session["Valido"])))
            {
                Valida.Visible = true;
                Valida.Text = "Senha Incorreta";

            }
            else
            {
                // Login is set only after a successful check, and WebGerente treats an empty Login
                // as not signed in.
                Session["Login"] = Cmbusuario.Text;
                Response.Redirect("WebGerente.aspx");

            }


        }

    }
}
