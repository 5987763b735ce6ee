/*
 * Handles login: the first load fills the user list from DETNEW..Usuario with logins of type A or
 * G, ordered by login. On submit it SHA1-hashes the upper-cased password through Criptografia,
 * reads the Tipo stored for that login and hash, and on A or G sets Session["logon"] to 1 and
 * redirects to Totaislojas.aspx.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Linq;
using System.Data;
using EvveTia.Classes.Config;
using EvveTia.Classes.AcessoDados;
namespace WEBBI
{
    public partial class Login : System.Web.UI.Page
    {
        public bool Valido { get; set; }
        public string Tipo { get; set; }
        public string Logar { get; set; }

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                // The list is bound only on the first request, so the user's selection survives
                // the postback from Button1.
                if (IsPostBack == false)
                {

                    Valido = false;
                    Cmbusuario.DataTextField = "Login";
                    Cmbusuario.DataSource = DAL.GetDataTable(CommandSql.Select("Select login,Tipo from DETNEW..Usuario where Tipo in('A','G') order by login"));
                    Cmbusuario.DataBind();
                }
            }
            catch (Exception)
            {
                // A failed query leaves the drop-down unbound and empty.
                Valido = false;
            }

        }
        protected void Button1_Click(object sender, EventArgs e)
        {
            // Single quotes in the login are doubled before it goes into the SQL text, and the
            // password is compared as its hash. With no matching row, Convert.ToString of the null
            // result gives an empty string.
            var tpUsu = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select(@"Select Tipo from DETNEW..Usuario where login ='" + Cmbusuario.Text.Replace("'", "''") + @"' AND Senha ='" + Criptografia.CriptografarSHA1(txtSenha.Text.ToUpper()) +@"'"))); 
            
            if (tpUsu == null)
            {
                Tipo = "";
                Valido = false;
            }
           
            // An empty or any other Tipo takes the else branch, which shows the invalid user type
            // message and returns.
            if (tpUsu.IN(new string[] { "A", "G" }))
            {
                Tipo = tpUsu;
                Valido = true;
                Session["logon"] = Convert.ToInt16(1);
                Response.Redirect("Totaislojas.aspx");

            }
            else 
            {
                Valida.Visible = true;
                Valida.Text = "Tipo de usuario invalido";
                return;
            }
                
            Logar=(Cmbusuario.Text );
            if (Valido == false)
                Valida.Visible = true;
            Valida.Text = "Senha Incorreta";

        }

        protected void txtSenha_TextChanged(object sender, EventArgs e)
        {

        }
    }
}
