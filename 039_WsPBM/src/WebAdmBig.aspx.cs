/*
 * Admin page for a _BigConnecta instance kept in Session["BIG"]. It shows and saves that
 * instance's connection settings, binds either pending transactions or payments to one grid, and
 * acts on the selected row. Session["Tipo"] records which list is bound, 1 for pending and 2 for
 * payments, so GridView1_SelectedIndexChanged knows which cells to copy into CredId, or into
 * AutorID and CartaoID. The consult, cancel and coupon buttons then act on those session keys and
 * do nothing while they are empty. Button visibility is switched to match the list shown.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
namespace WsPBM
{
    public partial class WebAdmBig : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                // The instance is created only on the first GET, so every postback reuses the same
                // object from the session.
                Session["BIG"] = new PBM.Gerenciadores._BigConnecta();
                CarregarInfo();
            }
        }

        protected void CarregarInfo()
        {
            string user;
            string senha;
            string rede;

            ((PBM.Gerenciadores._BigConnecta)Session["BIG"]).RetornaDadosConexao(out user, out senha, out rede);
            // These boxes are what Button8_Click later writes back through GravaDadosConexao.
            txtLogin.Text = user;
            txtSenha.Text = senha;
            txtRede.Text = rede;

        }

        protected void Button1_Click(object sender, EventArgs e)
        {
            // Tipo 1 means each row holds the authorization id in cell 1 and the card number in
            // cell 3.
            Session["Tipo"] = 1;
            GridView1.DataSource = ((PBM.Gerenciadores._BigConnecta)Session["BIG"]).ObterTransacoesPendentes();
            GridView1.DataBind();
            Button4.Visible = true;
            Button5.Visible = true;
            Button6.Visible = true;
            // Buttons 4, 5 and 6 act on the pending list, so they are shown, and the payment
            // detail button is hidden.
            Button3.Visible = false;
            lblmensagem.Visible = false;

            // This also hides the coupon entry that Button5 may have opened earlier.
            Label1.Visible = false;
            TextBox1.Visible = false;
            Button7.Visible = false;
            
        }

        protected void Button2_Click(object sender, EventArgs e)
        {
            // Tipo 2 means the id copied into CredId sits in cell 2 of each row.
            Session["Tipo"] = 2;
            GridView1.DataSource = ((PBM.Gerenciadores._BigConnecta)Session["BIG"]).ObterPagamentos();
            GridView1.DataBind();
            Button4.Visible = false;
            Button5.Visible = false;
            Button6.Visible = false;
            Button3.Visible = true;
            lblmensagem.Visible = false;
        }

        protected void Button3_Click(object sender, EventArgs e)
        {
            // Nothing happens until a payment row has been selected. No shown code clears CredId,
            // so a value from an earlier selection stays in use.
            if (!String.IsNullOrEmpty(Convert.ToString(Session["CredId"])))
            {
                GridView1.DataSource = ((PBM.Gerenciadores._BigConnecta)Session["BIG"]).ObterAutorPagamentos(Convert.ToString(Session["CredId"]));
                GridView1.DataBind();
            }
        }

        protected void GridView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Tipo is compared as a string even though an int was stored. A missing key converts
            // to an empty string, which matches neither branch, so only the message is hidden.
            if (Convert.ToString(Session["Tipo"]) == "2")
            {
                Session["CredId"] = Convert.ToString(((GridView)sender).Rows[((GridView)sender).SelectedIndex].Cells[2].Text);
            }
            if (Convert.ToString(Session["Tipo"]) == "1")
            {
                Session["AutorID"] = Convert.ToString(((GridView)sender).Rows[((GridView)sender).SelectedIndex].Cells[1].Text);
                Session["CartaoID"] = Convert.ToString(((GridView)sender).Rows[((GridView)sender).SelectedIndex].Cells[3].Text);
            }

            lblmensagem.Visible = false;
        }

        protected void Button4_Click(object sender, EventArgs e)
        {
            // Nothing happens until a row of the pending list has set AutorID.
            if (!String.IsNullOrEmpty(Convert.ToString(Session["AutorID"])))
            {
                GridView1.DataSource = ((PBM.Gerenciadores._BigConnecta)Session["BIG"]).ConsultaAutorizacaoSite(Convert.ToString(Session["AutorID"]));
                GridView1.DataBind();
            }

            
        }

        protected void Button6_Click(object sender, EventArgs e)
        {
            string msg;
            if (!String.IsNullOrEmpty(Convert.ToString(Session["AutorID"])))
            {
                PBM.Autorizacao autor = new PBM.Autorizacao();
                // Only the NSU is filled from the session. On failure the out message is shown in
                // place of the success text.
                autor.NSU = Convert.ToString(Session["AutorID"]);
                if (((PBM.Gerenciadores._BigConnecta)Session["BIG"]).CancelaAutorizacao(ref autor,out msg))
                {
                    
                    lblmensagem.Text = "Cancelado com sucesso!";
                }
                else
                {
                    lblmensagem.Text = msg;
                }
                lblmensagem.Visible = true;
            }
        }

        protected void Button5_Click(object sender, EventArgs e)
        {
            // The coupon entry is only revealed here; Button7 does the confirmation.
            Label1.Visible = true;
            TextBox1.Visible = true;
            Button7.Visible = true;
            
        }

        protected void Button7_Click(object sender, EventArgs e)
        {
            int NumCup;
            string msg;
            try
            {
                // Any text that is not a valid Int32 ends the handler with the invalid-coupon
                // message. Empty text also throws FormatException here. Example: "42" parses, "4a"
                // does not.
                NumCup = Convert.ToInt32(TextBox1.Text);
            }
            catch
            {
                lblmensagem.Text = "Numero de Cupom inválido!";
                lblmensagem.Visible = true;
                return;
            }
            if (String.IsNullOrEmpty(TextBox1.Text))
            {
                lblmensagem.Text = "Numero de Cupom inválido!";
                lblmensagem.Visible = true;
            }
            else
            {
                // With no selected pending row the click does nothing, and the coupon entry stays
                // visible.
                if (!String.IsNullOrEmpty(Convert.ToString(Session["AutorID"])))
                {
                    PBM.Autorizacao autor = new PBM.Autorizacao();
                    autor.NSU = Convert.ToString(Session["AutorID"]);
                    autor.NumCartao = Convert.ToString(Session["CartaoID"]);
                    // The text is parsed again; it already passed the check above.
                    autor.NumCupom = Convert.ToInt32(TextBox1.Text);
                    if (((PBM.Gerenciadores._BigConnecta)Session["BIG"]).ConfirmaImpressao(ref autor, out msg))
                    {

                        lblmensagem.Text = "Comfirmado com sucesso!";
                    }
                    else
                    {
                        lblmensagem.Text = msg;
                    }
                    lblmensagem.Visible = true;
                    // After any attempt, success or not, the coupon entry is hidden again.
                    Label1.Visible = false;
                    TextBox1.Visible = false;
                    Button7.Visible = false;
                }
            }
        }

        protected void Button8_Click(object sender, EventArgs e)
        {
            ((PBM.Gerenciadores._BigConnecta)Session["BIG"]).GravaDadosConexao(txtLogin.Text, txtSenha.Text, txtRede.Text);
        }
    }
}
