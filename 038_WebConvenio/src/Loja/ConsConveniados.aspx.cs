/*
 * Shows a searchable grid of members and fills a detail form for the row the user picks. On first
 * load the member table comes from Session["ConsultCli"], or is loaded through the DAL and then
 * stored there. It is also set as the shared Comunicacao.ReadConsulta, which the search box and
 * the timer use to rebuild the grid. Picking a row loads that member into _conveniados and copies
 * its fields into the form. The view button passes the member code to the purchase detail page
 * through Comunicacao.CodigoConveniado.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using WebConvenio.Classes;
using EvveTia.Classes.Convenio;



namespace WebConvenio.Loja {
    public partial class ConsConveniados : System.Web.UI.Page
    {
        /// <summary>
        /// Rebuilt on every request that binds the grid, because a new page instance serves each
        /// postback.
        /// </summary>
        private DataView _dataView;
        /// <summary>
        /// Starts as a fresh empty object on each request and is replaced only when a grid row is
        /// selected.
        /// </summary>
        EvveTia.Classes.Convenio.Conveniados _conveniados = new Conveniados();
        
        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                Comunicacao sistema = HttpContextHelper.Comunicacao; 
                CarregarEmpresa();
                if (Session["ConsultCli"] != null)
                    sistema.ReadConsulta = (DataTable)Session["ConsultCli"];
                else
                {
                    sistema.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta();
                    Session["ConsultCli"] = sistema.ReadConsulta;
                }
                _dataView = new DataView(sistema.ReadConsulta);
                // Quotes are doubled so the text stays a single RowFilter literal: O'Neil becomes
                // 'O''Neil'. With no trailing % here, only names equal to the box text match.
                _dataView.RowFilter = "Nome LIKE '" + TextBox1.Text.Replace("'", "''") + "'";
                GridView1.DataSource = _dataView;
                GridView1.DataBind();
            }

        }

        private void DescarregarEstrutura()
        {
           txtCodigo.Text = Convert.ToString(_conveniados.CodPessoa);
           txtcodEmp.Text =Convert.ToString(_conveniados.CodConvenio);
           // A code of zero or less leaves the list selection as it is, while txtcodEmp still
           // shows the value.
           if(_conveniados.CodConvenio>0)
               cmbEmp.SelectedValue = Convert.ToString(_conveniados.CodConvenio);
           txtNome.Text = _conveniados.BPessoa.Nome;
           CmbStatus.Text  = _conveniados.Status;
           txtObs.Text = _conveniados.MtvBloqueio;
           // "F" gives fixed-point with the culture's default decimals, so 150 shows as 150.00 or
           // 150,00.
           txtLimite.Text = _conveniados.Credito.ToString("F");
           txtInscr.Text = _conveniados.Matricula;
           txtCompras.Text = _conveniados.Compras.ToString("F");
           txtSaldo.Text = _conveniados.Saldo.ToString("F");
        }

        private void CarregarEmpresa()
        {
            cmbEmp.DataTextField = "RazaoSocial";
            cmbEmp.DataValueField = "CodConvenio";
            cmbEmp.DataSource = HttpContextHelper.DAL.Convenio.Listar();
            cmbEmp.DataBind();
        }

        protected void CmdVizual_Click(object sender, EventArgs e)
        {
            // Convert.ToInt32 throws FormatException while txtCodigo is empty, that is, before any
            // row has been selected.
            HttpContextHelper.Comunicacao.CodigoConveniado = Convert.ToInt32(txtCodigo.Text);
            ScriptManager.RegisterStartupScript(this, this.GetType(), "ok", "AbrirJanela('WebComprasDetalhes.aspx');", true);
        }

        protected void GridView1_SelectedIndexChanged(object sender, EventArgs e)
        {
            GridView sdr = (GridView)sender;
            int linha = sdr.SelectedIndex;
            // The member code is read from the text of the selected row's second cell.
            _conveniados = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(sdr.Rows[linha].Cells[1].Text));
            DescarregarEstrutura();
        }

     

        protected void GridView1_PreRender(object sender, EventArgs e)
        {
            // HeaderRow can be null when the grid is empty, so moving the header into thead is
            // guarded.
            if (GridView1.Rows.Count > 0)
            {
                GridView1.UseAccessibleHeader = true;
                GridView1.HeaderRow.TableSection = TableRowSection.TableHeader;

            }
        }

        protected void cmbEmp_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtcodEmp.Text = cmbEmp.SelectedValue;
        }

        protected void TextBox1_TextChanged(object sender, EventArgs e)
        {
            _dataView = new DataView(HttpContextHelper.Comunicacao.ReadConsulta);
            GridView1.DataSource = _dataView;
            // The trailing % makes this a prefix match, so typing "Ma" keeps Maria and Marcos.
            _dataView.RowFilter = "Nome LIKE '" + TextBox1.Text.Replace("'", "''") + "%'";
            GridView1.DataBind();
        }

        protected void Timer1_Tick(object sender, EventArgs e)
        {
            Comunicacao sistema = HttpContextHelper.Comunicacao;
            // Only ReadConsulta is reloaded; Session["ConsultCli"] keeps the table stored on first
            // load.
            sistema.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta();
            _dataView = new DataView(sistema.ReadConsulta);
            _dataView.RowFilter = "Nome LIKE '" + TextBox1.Text.Replace("'", "''") + "%'";
            GridView1.DataSource = _dataView;
            GridView1.DataBind();

        }
    }
}
