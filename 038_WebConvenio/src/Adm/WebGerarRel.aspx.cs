/*
 * Builds one of several Crystal Reports about member purchases and opens it in a popup window. On
 * the first visit the page fills the company combo and a member grid, and caches the member list
 * in session. The user picks a report type, a company code, a date range, a status, and either all
 * members of the company or members ticked in the grid. cmdGerar_Click validates these inputs,
 * then MontarRelatorio fills a DtReports dataset from the DAL and loads the matching .rpt file.
 * The finished report is stored on the shared Comunicacao object before the popup script is
 * registered.
 */
using CrystalDecisions.CrystalReports.Engine;
using EvveTia.Classes.Config;
using EvveTia.Classes.Convenio;
using DevExpress.Web;
using System;
using System.Collections.Generic;
using System.Data;
using WebConvenio.Classes;
using WebConvenio.DAL;
using System.Data.SqlClient;
using System.Web.UI.WebControls;
using System.Web.UI;
using System.Drawing;

namespace WebConvenio.Adm
{
    public partial class WebGerarRel : System.Web.UI.Page
    {
        /// <summary>
        /// A new report object for each page instance; MontarRelatorio loads one .rpt file into it
        /// and hands it to Comunicacao.dtr.
        /// </summary>
        ReportDocument oReport = new ReportDocument();
        SqlDataSource bindfunc = new SqlDataSource();
        SqlDataSource binemp = new SqlDataSource();
        private DataView Dv;
        /// <summary>
        /// Comma-separated member codes from the grid selection; MontarRelatorio checks it to
        /// choose between per-member and per-company purchase queries.
        /// </summary>
        private string Conveniados;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (IsPostBack)
                return;
            // Start each fresh visit with an empty table so ASPxGridView1_Load finds a stored
            // table to read Rows.Count from.
            Session["DT"] = new DataTable();
            CarregarEmpresa();
            CarregarFuncionarios();
        }
        private void CarregarFuncionarios()
        {
            // Caches the member list for the session: once Session["ConsultCli"] is set, later
            // calls reuse it and ignore the current txtEmp value.
            Comunicacao oCom = HttpContextHelper.Comunicacao;

            if (Session["ConsultCli"] != null)
                oCom.ReadConsulta = (DataTable)Session["ConsultCli"];
            else
            {
                // Prefixing "0" lets an empty company box parse as 0 instead of throwing; "12"
                // becomes "012", which is 12.
                oCom.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta(Convert.ToInt32("0" + txtEmp.Text));
                Session["ConsultCli"] = oCom.ReadConsulta;
            }

            Dv = new DataView(oCom.ReadConsulta);

            ASPxGridView1.DataSource = Dv;
            ASPxGridView1.DataBind();
        }

        private void CarregarEmpresa()
        {
            cmbEmp.TextField = "RazaoSocial";
            cmbEmp.ValueField = "CodConvenio";
            cmbEmp.DataSource = HttpContextHelper.DAL.Convenio.Listar();
            cmbEmp.DataBind();
        }

        private void MontaConveniados()
        {
            Conveniados = "";
            // With several field names, each selected row comes back as an object[] in that field
            // order, so linha[0] is the Codigo value.
            List<object> vl = ASPxGridView1.GetSelectedFieldValues("Codigo", "Nome", "Matricula", "StatusConv");
            foreach (object[] linha in vl)
            {
                Conveniados += "," + linha[0];
            }
            // Drops the leading comma: codes 5 and 8 build ",5,8" and end as "5,8". With no
            // selection the string stays empty.
            if (Conveniados.Length > 0)
                Conveniados = Conveniados.Remove(0, 1);
        }

        private void MontarRelatorio()
        {
            DtReports dt = new DtReports();

            // Cleared first so that only the selected-members branch below can make it non-empty;
            // case 0 relies on this to pick its query.
            Conveniados = "";
            if (!string.IsNullOrEmpty(txtEmp.Text))
                dt.Empresas.Load(HttpContextHelper.DAL.Convenio.Listar());

            dt.Imagem.Load(HttpContextHelper.DAL.Convenio.BuscarImagem());

            string status;
            status = rblStatus.SelectedValue;

            // Index 0 reports on every member of the company, and any other index uses only the
            // members ticked in the grid.
            if (RadioButtonList2.SelectedIndex == 0)
            {
                // Company code "999" calls BuscaCom with no arguments instead of filtering by
                // company.
                if(txtEmp.Text == "999") {
                    dt.Conveniados.Load(HttpContextHelper.DAL.Conveniados.BuscaCom());
                }else { 
                dt.Conveniados.Load(HttpContextHelper.DAL.Conveniados.BuscarCom(txtEmp.Text, 0));
                } 
            }
            else {
                MontaConveniados();
                dt.Conveniados.Load(HttpContextHelper.DAL.Conveniados.BuscaCom(Conveniados));
            } 

            Comunicacao oCom = HttpContextHelper.Comunicacao;
            // Each case loads its own .rpt file and the tables it needs into the same dataset.
            // Case 2 loads no purchases and uses only the company, image and member tables already
            // filled above. A value with no case leaves the report unloaded and Comunicacao.dtr
            // unchanged.
            switch (Convert.ToInt32(RadioButtonList1.SelectedValue))
            {
                case 0:
                    //Detalhado Por Conveniado
                    oReport.Load(Server.MapPath("~/Relatorios/ComprasConveniado.rpt"));
                    // A non-empty list means members were picked in the grid, so purchases are
                    // fetched for those codes only, not for the whole company.
                    if (Conveniados.Length > 0) {
                        dt.Compras.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaComprasCOnv(Conveniados, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text), status));
                    } else {
                        dt.Compras.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaCompras(txtEmp.Text, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text), status));
                    }
                    oReport.SetDataSource(dt);
                    oCom.dtr = oReport;
                    break;
                case 1:
                    //Detalhado por Convênio - (Empresa)
                    oReport.Load(Server.MapPath("~/Relatorios/ComprasConveniadoEmpresa.rpt"));
                    dt.Compras.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaCompras(txtEmp.Text, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text), status));
                    oReport.SetDataSource(dt);
                    oCom.dtr = oReport;

                    break;
                case 3:
                    //Detalhado Por Produto (Produto)
                    oReport.Load(Server.MapPath("~/Relatorios/ProdutoCompraConveniado.rpt"));
                    dt.Compras.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaCompras(txtEmp.Text, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text), status));
                    dt.Produtos.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaProdutos(txtEmp.Text, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text)));
                    oReport.SetDataSource(dt);
                    oCom.dtr = oReport;
                    break;
                case 2:
                    //Relatório de Conveniados
                    oReport.Load(Server.MapPath("~/Relatorios/ConveniadosEmpresa.rpt"));
                    oReport.SetDataSource(dt);
                    oCom.dtr = oReport;
                    break;
                case 4:
                    //Sintético por Empresa(Sintetico)
                    oReport.Load(Server.MapPath("~/Relatorios/ComprasConvSint.rpt"));
                    dt.Compras.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaCompras(txtEmp.Text, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text), status));
                    oReport.SetDataSource(dt);
                    oCom.dtr = oReport;
                    break;
                case 5:
                    //Boleto Por Conveniado
                    oReport.Load(Server.MapPath("~/Relatorios/BoletoConveniado.rpt"));
                    dt.Compras.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaComprasBoleto(txtEmp.Text, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text), status));
                    dt.Produtos.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaProdutos(txtEmp.Text, Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text)));
                    oReport.SetDataSource(dt);
                    oCom.dtr = oReport;
                    break;
            }
            
        }

        protected void LinkButton1_Click(object sender, EventArgs e)
        {
            Response.Clear();
            // Clears the buffered response and writes only the server path of the report file.
            Response.Write(Server.MapPath("~/Relatorios/ComprasConveniado.rpt"));
        }

        protected void RadioButtonList2_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The radio index doubles as the MultiView index, so the list items and the views must
            // stay in the same order.
            MultiView1.ActiveViewIndex = RadioButtonList2.SelectedIndex;
            if (RadioButtonList2.SelectedIndex == 1) {
                // Placing the member list in Session["DT"] lets ASPxGridView1_Load rebind the grid
                // on later postbacks.
                Session["DT"] = HttpContextHelper.Comunicacao.ReadConsulta;
                ASPxGridView1.DataSource = Session["DT"];
                ASPxGridView1.DataBind();
            }
        }

        protected void GridView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (Session["ListConv"] == null)
                Session["ListConv"] = new List<int>();
            ((List<int>)Session["ListConv"]).Add(Convert.ToInt32(((GridView)sender).Rows[((GridView)sender).SelectedIndex].Cells[1].Text));
        }

        protected void cmbEmp_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        protected void LinkButton2_Click(object sender, EventArgs e)
        {

        }
        #region Validação e Controle de Erros
        /// <summary>
        /// Validar os dados informados
        /// </summary>
        public bool validador()
        {
            // Each empty field gets a red border and a filled one has its border reset, so marks
            // from an earlier failed attempt are cleared.
            dtDe.BorderColor = (string.IsNullOrEmpty(dtDe.Text.Trim()))
                ? Color.Red
                : Color.Empty;

            dtAte.BorderColor = (string.IsNullOrEmpty(dtAte.Text.Trim()))
                ? Color.Red
                : Color.Empty;

            // The company code must also pass the IsNumeric check, because the DAL calls receive
            // it as a number or numeric text.
            txtEmp.BorderColor = (string.IsNullOrEmpty(txtEmp.Text.Trim()) || !txtEmp.Text.IsNumeric())
                ? Color.Red
                : Color.Empty;
            // Verificar campos Vazios
            if (dtDe.BorderColor == Color.Red || dtAte.BorderColor == Color.Red || txtEmp.BorderColor == Color.Red)
                return false;

            return true;
        }
        #endregion
        protected void cmdGerar_Click(object sender, EventArgs e)
        {
            if (!validador()) return;
            MontarRelatorio();
            // Adding the current time to the second makes each window name unique, so reports
            // generated at different seconds open in separate windows.
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirJanela3('WebRelatorio.aspx','GerarRel"+DateTime.Now.ToString("ddMMyyyyHHmmss")+"',800,600);", true);
        }
        protected void ASPxGridView1_Load(object sender, EventArgs e)
        {
            // Skips binding when the session has no table or an empty one, such as the blank table
            // stored on the first visit.
            if (!(Session["DT"] is DataTable) || ((DataTable)Session["DT"]).Rows.Count <= 0)
                return;
            ASPxGridView1.DataSource = Session["DT"];
            ASPxGridView1.DataBind();
        }

        protected void ASPxGridView1_AutoFilterCellEditorInitialize(object sender, ASPxGridViewEditorEventArgs e)
        {

        }

        protected void ASPxGridView1_BeforeHeaderFilterFillItems(object sender, ASPxGridViewBeforeHeaderFilterFillItemsEventArgs e)
        {

        }

        protected void cmbEmp_SelectedIndexChanged1(object sender, EventArgs e)
        {
            // Copies the selected CodConvenio into the company box, which validation and the
            // report queries read.
            txtEmp.Text = cmbEmp.Value.ToString();
        }

        protected void ASPxGridView1_SelectionChanged(object sender, EventArgs e)
        {
            
        }

        protected void ASPxGridView1_DataBinding(object sender, EventArgs e)
        {
            
        }

        protected void ASPxGridView1_SelectionChanged1(object sender, EventArgs e)
        {
            
        }

        protected void CmbCarregar_Click(object sender, EventArgs e)
        {
            // Only rebuilds the Conveniados code list from the current grid selection.
            MontaConveniados();
        }
    }
}
