/*
 * Drives a two-view admin page for settling company invoices and closing loose purchases for a
 * single holder. In the first view, picking a company loads its invoices into grdFatura, selecting
 * an invoice fills the edit fields and per-store totals, and the action buttons then settle,
 * cancel, list per-client lines or build a report for txtNumero. In the second view, the purchases
 * of the holder in txtCodConv are listed with checkboxes, and the ticked rows are closed together
 * for one paid value. The holder lookup and the report both pass data through the shared
 * Comunicacao object from HttpContextHelper.
 */
using System;
using EvveTia;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using EvveTia.Classes;
using CrystalDecisions.CrystalReports.Engine;
using EvveTia.Classes.Convenio;
using EvveTia.Classes.Convenio.DAL;
using EvveTia.Classes.Convenio.DTO;
using EvveTia.Classes.Config;
using System.Drawing;
using WebConvenio.Classes;

namespace WebConvenio.Adm
{
    public partial class WebPagamentos : System.Web.UI.Page
    {
        /// <summary>
        /// Scratch table shared by Carregar and ImageButton1_Click; each replaces it before
        /// loading, and since a new page object serves each request it never carries rows between
        /// postbacks.
        /// </summary>
        DataTable DtFat = new DataTable();

        /// <summary>
        /// The company list is bound only on the first request, so a postback does not rebind the
        /// combo and lose the user's selection.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
                CarregarEmpresa();
        }

        /// <summary>
        /// Each item shows RazaoSocial and carries CodConvenio as its value, which the other
        /// handlers read through cmbEmp.Value.
        /// </summary>
        private void CarregarEmpresa()
        {
            cmbEmp.TextField = "RazaoSocial";
            cmbEmp.ValueField = "CodConvenio";
            cmbEmp.DataSource = Classes.HttpContextHelper.DAL.Convenio.Listar();
            cmbEmp.DataBind();
        }

        protected void GridView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The selected index comes from the grid that raised the event, but the cells are read
            // from grdFatura, so both are expected to be the same grid.
            GridView gd = (GridView)sender;

            txtNumero.Text = Convert.ToString(grdFatura.Rows[gd.SelectedIndex].Cells[1].Text);
            txtTotal.Text = Convert.ToString(grdFatura.Rows[gd.SelectedIndex].Cells[4].Text);
            txtDataPagto.Text = DateTime.Now.ToString("dd/MM/yyyy");

            // Cell 5 holds a status code: P shows as A Pagar and B as Pago; any other code leaves
            // txtStatus with its earlier text.
            switch (Convert.ToString(grdFatura.Rows[gd.SelectedIndex].Cells[5].Text))
            {
                case "P":
                    txtStatus.Text = "A Pagar";
                    break;
                case "B":
                    txtStatus.Text = "Pago";
                    break;
            }

            txtPago.Focus();

            // Per-store totals need both the company in cmbEmp and the invoice number set just
            // above.
            dgTotLojas.DataSource = Classes.HttpContextHelper.DAL.FaturasConvenio.FaturaLoja(Convert.ToInt32(cmbEmp.Value), txtNumero.Text);
            dgTotLojas.DataBind();
        }

        protected void cmbEmp_SelectedIndexChanged(object sender, EventArgs e)
        {
            // txtcodEmp mirrors the combo value because validador, LinkButton7_Click and
            // LinkButton8_Click read the company code from this text box.
            txtcodEmp.Text = cmbEmp.Value.ToString();
            Carregar();
        }

        private void Carregar()
        {
            // The old source is dropped and a fresh table is filled from the reader, so the grid
            // shows only this company's invoices.
            grdFatura.DataSource = null;
            DtFat = new DataTable();
            DtFat.Load(Classes.HttpContextHelper.DAL.FaturasConvenio.Buscar(Convert.ToInt32(cmbEmp.Value)));

            grdFatura.DataSource = DtFat;
            grdFatura.DataBind();
        }

        private void Limpar()
        {
            // txtDataPagto is left as it is, so the payment date survives from one settlement to
            // the next.
            txtNumero.Text = "";
            txtTotal.Text = "";
            txtStatus.Text = "";
            txtPago.Text = "";
        }

        protected void txtPago_TextChanged(object sender, EventArgs e)
        {
        }

        public bool validador()
        {
            // Each rule sets a red border on failure and clears it with Color.Empty on success, so
            // a field fixed on a later try loses its old mark; for example an empty txtPago turns
            // red and the method returns false.
            txtcodEmp.BorderColor = !string.IsNullOrEmpty(txtcodEmp.Text.Trim()) && Convert.ToInt32(Extension.IsNumeric(txtcodEmp.Text)) == 1 ? Color.Empty : Color.Red;
            txtPago.BorderColor = !string.IsNullOrEmpty(txtPago.Text.Trim()) && Convert.ToInt32(Extension.IsNumeric(txtPago.Text)) == 1 ? Color.Empty : Color.Red;
            txtDataPagto.BorderColor = !string.IsNullOrEmpty(txtDataPagto.Text.Trim()) ? Color.Empty : Color.Red;

            // All three fields are checked before this test, so every bad field is marked at once
            // and not only the first one.
            if (txtcodEmp.BorderColor == Color.Red || txtPago.BorderColor == Color.Red || txtDataPagto.BorderColor == Color.Red)
                return false;
            return true;
        }

        protected void LinkButton1_Click(object sender, EventArgs e)
        {
            if (!validador() || string.IsNullOrEmpty(txtNumero.Text.Trim()))
                return;

            // Runs only after validation; the invoice number comes from the selected row, and an
            // empty number is rejected above.
            Classes.HttpContextHelper.DAL.FaturasConvenio.BaixarFatura(Convert.ToInt32(txtNumero.Text), Convert.ToDouble(txtPago.Text));

            // The fields are cleared and the invoice grid is reloaded so the settled invoice shows
            // its new state and cannot be settled twice from stale text.
            Limpar();
            Carregar();
        }
        #region FUNÇÕES PARA ALTERAR VALORES SELECIONADOS

        void CalculaSelecionados()
        {
            // Sums column 3 of ticked rows; for example, ticked rows of 10.5 and 4 give 14.5,
            // shown as 14.50 with the culture's decimal separator.
            double vlSel = 0;
            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                if (((CheckBox)(grdCompras.Rows[i].FindControl("CheckBox2"))).Checked)
                {
                    vlSel += Convert.ToDouble(grdCompras.Rows[i].Cells[3].Text);
                }
            }
            txtValAtual.Text = vlSel.ToString("F");
        }

        void AlterarSelecao(bool PMarca)
        {
            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                CheckBox c = (CheckBox)(grdCompras.Rows[i].FindControl("CheckBox2"));
                c.Checked = PMarca;
            }
            // The total is recomputed after every box is changed, because setting Checked from
            // code raises no postback of its own.
            CalculaSelecionados();
        }

        /// <summary>
        /// Builds a comma-separated list of quoted codes from column 0 of ticked rows, doubling any
        /// single quote inside a code; codes 12 and 3'4 give '12','3''4', and no ticked rows give
        /// an empty string.
        /// </summary>
        string MontaAutorizacoes()
        {
            string s = "";
            for (int i = 0; i < grdCompras.Rows.Count; i++)
            {
                if (((CheckBox)(grdCompras.Rows[i].FindControl("CheckBox2"))).Checked)
                {
                    s += "'" + grdCompras.Rows[i].Cells[0].Text.Replace("'", "''") + "',";
                }
            }
            if (s.Length > 0)
            {
                // Drops the trailing comma left by the last item.
                s = s.Substring(0, s.Length - 1);
            }
            return s;
        }
        #endregion

        protected void CheckBox2_CheckedChanged(object sender, EventArgs e)
        {
            CalculaSelecionados();
        }

        protected void LinkButton2_Click(object sender, EventArgs e)
        {
            // Same red-border rule as validador, applied to the holder code and the paid value.
            txtCodConv.BorderColor = !string.IsNullOrEmpty(txtCodConv.Text.Trim()) && Convert.ToInt32(Extension.IsNumeric(txtCodConv.Text)) == 1 ? Color.Empty : Color.Red;
            txtValPag.BorderColor = !string.IsNullOrEmpty(txtValPag.Text.Trim()) && Convert.ToInt32(Extension.IsNumeric(txtValPag.Text)) == 1 ? Color.Empty : Color.Red;
            if (txtCodConv.BorderColor == Color.Red || txtValPag.BorderColor == Color.Red)
                return;
            
            
            double vlPag = 0;
            
            
            if (!string.IsNullOrEmpty(txtValPag.Text))
            {
                vlPag = Convert.ToDouble(txtValPag.Text);
            }
            else
            {
                vlPag = Convert.ToDouble(txtValAtual.Text);
            }

            // After closing, the purchases grid is reloaded so the closed rows drop out; the
            // handler is called directly with null arguments because it reads neither of them.
            Classes.HttpContextHelper.DAL.FaturasConvenio.FecharFaturaAvulsa(Convert.ToInt32(txtCodConv.Text), MontaAutorizacoes(), vlPag, true, 0);
            
            ImageButton1_Click(ImageButton1, null);
        }

        protected void ImageButton1_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            grdCompras.DataSource = null;
            DtFat = new DataTable();
            DtFat.Load(Classes.HttpContextHelper.DAL.ComprasConvenio.BuscaAutorizacoesFaturasAnaliticaAbertasEPendentes(txtCodConv.Text));

            grdCompras.DataSource = DtFat;
            grdCompras.DataBind();
        }

        protected void CheckBox1_CheckedChanged(object sender, EventArgs e)
        {
            // The header box ticks or clears every row box to match its own state.
            AlterarSelecao((CheckBox1.Checked));
        }

        protected void LinkButton3_Click(object sender, EventArgs e)
        {
            // Index 0 shows the first view, View1, with the invoice controls; LinkButton4 shows
            // View2 with the purchases.
            MultiView1.ActiveViewIndex = 0;
        }

        protected void LinkButton4_Click(object sender, EventArgs e)
        {
            MultiView1.ActiveViewIndex = 1;
        }

        protected void LinkButton5_Click(object sender, EventArgs e)
        {
            UpdatePanel2.Update();

            Comunicacao com = Classes.HttpContextHelper.Comunicacao;
            // The old lookup result is cleared before the timer starts, so its first tick cannot
            // take a value left over from an earlier lookup.
            com.RetornoConsulta = null;
            Timer1.Enabled = true;

            // The holder list is cached in the session under ConsultCli, so only the first lookup
            // in a session queries the database.
            if (Session["ConsultCli"] != null)
                com.ReadConsulta = (System.Data.DataTable)Session["ConsultCli"];
            else
            {
                com.ReadConsulta = Classes.HttpContextHelper.DAL.Conveniados.ListarConsulta();
                Session["ConsultCli"] = com.ReadConsulta;

            }
            com.SourceMenber = "Nome";

            // AbrirModal opens the lookup on the client; Timer1_Tick then polls Comunicacao until
            // the lookup writes RetornoConsulta.
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirModal();", true);
        }

        protected void Timer1_Tick(object sender, EventArgs e)
        {
            Comunicacao com = Classes.HttpContextHelper.Comunicacao;
            // Until the lookup has a result, each tick does nothing and the timer keeps running.
            if (com.RetornoConsulta == null)
                return;
            txtCodConv.Text = Classes.HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(com.RetornoConsulta)).CodPessoa.ToString();
            // The result is cleared and the timer is stopped before the reload, so the same
            // selection is not handled on a later tick.
            com.RetornoConsulta = null;
            Timer1.Enabled = false;
            ImageButton1_Click(ImageButton1, null);
        }

        protected void LinkButton6_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(txtNumero.Text.Trim()))
                return;
            Classes.HttpContextHelper.DAL.FaturasConvenio.CancelarFatura(Convert.ToInt32(txtNumero.Text));
        }

        protected void ImageButton2_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            // An unparsable or empty payment date falls back to the current time rather than
            // stopping the reopen.
            DateTime dat = DateTime.Now;
            try
            {
                dat = Convert.ToDateTime(txtDataPagto.Text);
            }
            catch
            {
                dat = DateTime.Now;
            }
            // The client code comes from the clicked button's AlternateText, so each row's button
            // carries its own client.
            Classes.HttpContextHelper.DAL.FaturasConvenio.ReabrirFaturaCliente(Convert.ToInt32(((ImageButton)sender).AlternateText), Convert.ToInt32(txtNumero.Text), dat);
        }

        protected void ImageButton3_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            int iLin = -1;

            // Finds the GridView1 row whose first cell matches the clicked button's AlternateText;
            // with no match the handler returns without changes.
            for (int i = 0; i < GridView1.Rows.Count; i++)
            {
                if (GridView1.Rows[i].Cells[0].Text == ((ImageButton)sender).AlternateText)
                {
                    iLin = i;
                    break;
                }
            }

            if (iLin < 0)
                return;

            // Prefixing "0" lets an empty box convert to 0, while a value such as 12.5 becomes
            // 012.5 and still converts to 12.5.
            double vlPg = Convert.ToDouble("0" + ((TextBox)(GridView1.Rows[iLin].FindControl("txtValPago"))).Text);
            DateTime dat = DateTime.Now;
            try
            {
                dat = Convert.ToDateTime(txtDataPagto.Text);
            }
            catch
            {
                dat = DateTime.Now;
            }

            // Cell 2 of the matched row supplies the amount due, passed alongside the typed paid
            // value and the date.
            Classes.HttpContextHelper.DAL.FaturasConvenio.FecharFaturaCliente(Convert.ToInt32(((ImageButton)sender).AlternateText), Convert.ToInt32(txtNumero.Text), Convert.ToDouble(GridView1.Rows[iLin].Cells[2].Text), vlPg, dat);
        }

        protected void LinkButton7_Click(object sender, System.EventArgs e)
        {
            if (string.IsNullOrEmpty(txtNumero.Text.Trim()))
                return;
            // Needs a company code in txtcodEmp, which is set when the combo changes, and an
            // invoice number; an empty number returns before any query.
            GridView1.DataSource = Classes.HttpContextHelper.DAL.FaturasConvenio.BuscaFatCliente(Convert.ToInt32(txtcodEmp.Text), Convert.ToInt32(txtNumero.Text));
            GridView1.DataBind();
        }

        protected void LinkButton8_Click(object sender, EventArgs e)
        {
            ReportDocument Rpt = new ReportDocument();
            EvveTia.Classes.Convenio.DtReports dt = new EvveTia.Classes.Convenio.DtReports();
            Comunicacao com = Classes.HttpContextHelper.Comunicacao;

            // The three tables of the report dataset are filled for the company in txtcodEmp and
            // the invoice in txtNumero.
            dt.Empresas.Load(Classes.HttpContextHelper.DAL.Convenio.Listar(Convert.ToInt32(txtcodEmp.Text)));
            dt.Conveniados.Load(Classes.HttpContextHelper.DAL.Conveniados.BuscarCom(txtcodEmp.Text, 0));
            dt.Compras.Load(Classes.HttpContextHelper.DAL.ComprasConvenio.BuscaFaturaAbertaOuPendente(Convert.ToInt32(txtcodEmp.Text), txtNumero.Text));

            Rpt.Load(Server.MapPath("~/Relatorios/ComprasConveniado.rpt"));
            com.DtRepot = dt;
            Rpt.SetDataSource(dt);
            // The bound report is left in Comunicacao.dtr for WebRelatorio.aspx, which exports it
            // and clears it.
            com.dtr = Rpt;

            // The second argument carries a ddMMyyyyHHmmss timestamp, so clicks in different
            // seconds give different names.
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirJanela3('WebRelatorio.aspx','RelFatura" + DateTime.Now.ToString("ddMMyyyyHHmmss") + "',800,600);", true);
        }
    }
}
