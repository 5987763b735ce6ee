/*
 * Lets a store settle a member's authorizations. Searching by code loads the open and pending rows
 * into the grid, or a summary when txtAS holds "B". Ticking rows sums their values, and saving
 * closes an invoice for the ticked authorizations and then reloads the grid. A member lookup popup
 * runs through the session's Comunicacao: LinkButton5 fills its lookup table and starts Timer1,
 * which polls for the popup's answer.
 */
using System;
using System.Data;
using System.Web.UI.WebControls;
using WebConvenio.Classes;

namespace WebConvenio.Loja
{
    public partial class WebPagConveniado : System.Web.UI.Page
    {
        /// <summary>
        /// A page instance lives for one request, so this table holds only the current click's data
        /// and is not kept across postbacks.
        /// </summary>
        private DataTable DtFat = new DataTable();
        protected void Page_Load(object sender, EventArgs e)
        {
           
        }

        protected void ImageButton1_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            grdCompras.DataSource = null;
            DtFat = new DataTable();
            if (string.IsNullOrEmpty(txtCodConv.Text))
                return;

            // Any txtAS value other than exactly "B", including an empty one, selects the detailed
            // query.
            if(txtAS.Text != "B")
                 DtFat.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaAutorizacoesFaturasAnaliticaAbertasEPendentes(txtCodConv.Text));
            else
                DtFat.Load(HttpContextHelper.DAL.ComprasConvenio.BuscarInformacaoAutorizacaoFaturaSintetica(txtCodConv.Text));

            var conv = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(txtCodConv.Text));
            // Replaces the typed code with the loaded record's code and fills in the name; a
            // non-numeric code makes Convert.ToInt32 throw.
            txtCodConv.Text = conv.CodPessoa.ToString();
            txtNome.Text = conv.BPessoa.Nome;
            txtValAtual.Text= "0.00";
            txtValPag.Text = "";
            grdCompras.DataSource = DtFat;
            grdCompras.DataBind();
        }

        protected void CheckBox2_CheckedChanged(object sender, EventArgs e)
        {
            CalculaSelecionados();
        }

        protected void Timer1_Tick(object sender, EventArgs e)
        {
            var Coms = HttpContextHelper.Comunicacao;
            // Null means the popup has not answered yet; "-1" means it closed without a choice, so
            // the fields stay as they were.
            if (Coms.RetornoConsulta == null)
                return;
            if (Coms.RetornoConsulta != "-1")
            {
                var conv = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(Coms.RetornoConsulta));
                txtCodConv.Text = conv.CodPessoa.ToString();
                txtNome.Text = conv.BPessoa.Nome;
            }
            // The answer is cleared and the timer stopped before reloading, so the next tick does
            // not handle the same answer again.
            Coms.RetornoConsulta = null;
            Timer1.Enabled = false;
            ImageButton1_Click(ImageButton1, null);
        }

        protected void LinkButton5_Click(object sender, EventArgs e)
        {
            UpdatePanel2.Update();
            var Com = HttpContextHelper.Comunicacao;
            Com.RetornoConsulta = null;
            Timer1.Enabled = true;
            // The lookup list is cached in the session after the first query and reused on later
            // opens.
            if (Session["ConsultCli"] != null)
                Com.ReadConsulta = (DataTable)Session["ConsultCli"];
            else
            {
                Com.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta();
                Session["ConsultCli"] = Com.ReadConsulta;
            }

            Com.SourceMenber = "Nome";
            System.Web.UI.ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirJanela2('Consultas.aspx', 300, 700);", true);
        }

        /// <summary>
        /// Returns the first-column values of ticked rows as a quoted, comma-separated list:
        /// ticking rows 12 and 15 gives '12','15', and ticking none gives an empty string.
        /// </summary>
        private string MontaAutorizacoes()
        {
            string Texto = "";

            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                var Check = (CheckBox)grdCompras.Rows[i].FindControl("CheckBox2");
                if (Check.Checked)
                {
                    Texto += "'" + grdCompras.Rows[i].Cells[0].Text + "',";
                }
            }

            if (Texto.Length > 0)
            {
                Texto = Texto.Substring(0, Texto.Length - 1);
            }
            return Texto;
        
    }

        protected void LinkButton2_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(txtCodConv.Text))
                return;
            double Valorpag = 0;
            // An empty amount pays the ticked total shown in txtValAtual.
            if (string.IsNullOrEmpty(txtValPag.Text))
            {
                Valorpag = Convert.ToDouble(txtValAtual.Text);
            }
            else
                Valorpag = Convert.ToDouble(txtValPag.Text);

            HttpContextHelper.DAL.FaturasConvenio.FecharFaturaAvulsa(Convert.ToInt32(txtCodConv.Text), MontaAutorizacoes(), Valorpag, true, 0);
            ImageButton1_Click(ImageButton1, null);

        }

        protected void CheckBox1_CheckedChanged(object sender, EventArgs e)
        {
            AlterarSelecao();
        }

        private void CalculaSelecionados()
        {
            double Total = 0;
            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                var Check = (CheckBox)grdCompras.Rows[i].FindControl("CheckBox2");
                if (Check.Checked)
                {
                    Total += Convert.ToDouble(grdCompras.Rows[i].Cells[3].Text);
                }
            }
            txtValAtual.Text = Total.ToString("F");
        }

        /// <summary>
        /// Copies the header checkbox state to every row, then recomputes the total.
        /// </summary>
        private void AlterarSelecao()
        {
            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                var Check = (CheckBox)grdCompras.Rows[i].FindControl("CheckBox2");
                Check.Checked = CheckBox1.Checked;
            }
            CalculaSelecionados();
        }

        protected void grdCompras_SelectedIndexChanged(object sender, EventArgs e)
        {
        }
    }
}
