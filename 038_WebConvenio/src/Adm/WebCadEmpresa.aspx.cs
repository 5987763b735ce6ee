/*
 * Maintains a company record on one page: CarregarEstrutura copies the form controls into the Emp
 * object, and DescarregarEstrutura copies Emp back into them. Saving runs validador,
 * CarregarEstrutura and the DAL write, then clears the form. A search puts the full list in the
 * shared HttpContextHelper.Comunicacao object and opens a client modal, and Timer1 polls that
 * object until the modal returns a code, then loads that record. Report handlers fill a DtReports
 * dataset, bind it to a Crystal ReportDocument and pass both through Comunicacao to
 * WebRelatorio.aspx, which opens in a new window.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using EvveTia.Classes.Convenio;
using EvveTia.Classes.Config;

using WebConvenio.Classes;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using CrystalDecisions.Web;
using EvveTia.Classes.Comercial;

namespace WebConvenio.Adm
{
    public partial class WebCadEmpresa : System.Web.UI.Page
    {
        private ReportDocument oReport = new CrystalDecisions.CrystalReports.Engine.ReportDocument();
        /// <summary>
        /// ASP.NET builds a new page instance for every request, so Emp starts empty on each
        /// postback. Between requests its values live only in the form controls, which is why each
        /// handler rebuilds it from them or from the DAL.
        /// </summary>
        private EvveTia.Classes.Convenio.Convenio Emp = new EvveTia.Classes.Convenio.Convenio();
        protected void Page_Load(object sender, EventArgs e)
        {
            // The order matters because CarregarCidades reads cmbUf.Text, so the state must be
            // selected before the cities are bound. Skipping this on postbacks keeps the user's
            // selections.
            if (!IsPostBack)
            {
                CarregarUfs();
                cmbUf.SelectedValue = "GO";
                CarregarCidades();
                cmbCidade.SelectedValue = "5208707";
            }
        }

        private void CarregarUfs()
        {
            cmbUf.DataTextField = "Uf";
            cmbUf.DataValueField = "Uf";
            // Text and value are both the Uf column, so the label shown is the stored value.
            cmbUf.DataSource = HttpContextHelper.DAL.Cidades.ListarUfs();
            cmbUf.DataBind();
        }

        private void CarregarCidades()
        {
            cmbCidade.DataTextField = "Nome";
            cmbCidade.DataValueField = "CodMunicipio";
            // For a DropDownList, Text returns the selected value, so this lists the cities of the
            // chosen state.
            cmbCidade.DataSource = HttpContextHelper.DAL.Cidades.ListarCidades(cmbUf.Text);
            cmbCidade.DataBind();
        }

        /// <summary>
        /// Every field is checked even after a failure, so all invalid boxes turn red at once. For
        /// example, an address of "   " trims to empty, gets a red border and makes the result
        /// false.
        /// </summary>
        public bool validador()
        {
            txtJuros.BorderColor = !string.IsNullOrEmpty(txtJuros.Text.Trim()) && txtJuros.Text.IsNumeric() ? System.Drawing.Color.Empty : System.Drawing.Color.Red;
            txtFechamento.BorderColor = !string.IsNullOrEmpty(txtFechamento.Text.Trim()) && txtFechamento.Text.IsNumeric() ? System.Drawing.Color.Empty : System.Drawing.Color.Red;
            txtVenc1.BorderColor = !string.IsNullOrEmpty(txtVenc1.Text.Trim()) && txtVenc1.Text.IsNumeric() ? System.Drawing.Color.Empty : System.Drawing.Color.Red;
            txtlimiteG.BorderColor = !string.IsNullOrEmpty(txtlimiteG.Text.Trim()) && txtlimiteG.Text.IsNumeric() ? System.Drawing.Color.Empty : System.Drawing.Color.Red;
            txtEnd.BorderColor = !string.IsNullOrEmpty(txtEnd.Text.Trim()) ? System.Drawing.Color.Empty : System.Drawing.Color.Red;
            txtCnpj.BorderColor = !string.IsNullOrEmpty(txtCnpj.Text.Trim()) ? System.Drawing.Color.Empty : System.Drawing.Color.Red;
            txtRazao.BorderColor = !string.IsNullOrEmpty(txtRazao.Text.Trim()) ? System.Drawing.Color.Empty : System.Drawing.Color.Red;
                return txtJuros.BorderColor != System.Drawing.Color.Red && txtFechamento.BorderColor != System.Drawing.Color.Red && txtVenc1.BorderColor != System.Drawing.Color.Red && txtlimiteG.BorderColor != System.Drawing.Color.Red && txtEnd.BorderColor != System.Drawing.Color.Red && txtCnpj.BorderColor != System.Drawing.Color.Red && txtRazao.BorderColor != System.Drawing.Color.Red;
        }

        private void CarregarEstrutura()
        {
            // A blank code leaves CodConvenio as a new Convenio sets it.
            if (!string.IsNullOrEmpty(txtCodigo.Text))
                Emp.CodConvenio = Convert.ToInt32(txtCodigo.Text);
            // Prefixing "0" turns blank text into 0 and "12" into "012", which parses as 12.
            // Non-digit text still throws FormatException.
            Emp.CodPessoa = Convert.ToInt32("0" + txtCodPessoa.Text);
            if (Emp.CodPessoa > 0)
            {
                // The stored person is loaded only for a positive code, and the form values below
                // then overwrite its fields.
                Emp.BPessoa = EvveTia.Classes.Geral.Pessoa.Buscar(Convert.ToInt32("0" + txtCodPessoa.Text));
            }
            Emp.BPessoa.CodPessoa = Emp.CodPessoa;
            Emp.BPessoa.Nome = txtRazao.Text;
            Emp.BPessoa.Endereco = txtEnd.Text;
            // An empty city list gives an empty SelectedValue, and converting it throws.
            Emp.BPessoa.CodCidade= Convert.ToInt32(cmbCidade.SelectedValue);
            Emp.BPessoa.UF = cmbUf.Text;
            Emp.BPessoa.Cpf = txtCnpj.Text.LimparCaracteres();
            Emp.BPessoa.TelFixo = txtTelefone.Text;
            Emp.BPessoa.TelCelular = txtFax.Text;
            Emp.Contato = txtContato.Text;
            // This conversion has no "0" prefix, so txtlimiteG must hold a number. BtnGravar
            // ensures this through validador.
            Emp.LimiteGeral = Convert.ToDouble(txtlimiteG.Text);
            Emp.Vencimento = txtVenc1.Text;
            Emp.Status = CmbStatus.SelectedValue;
            Emp.Fechamento = Convert.ToInt32("0" + txtFechamento.Text);
            Emp.TaxaJuros = Convert.ToSingle("0" + txtJuros.Text);
            Emp.Motivo = txtObs.Text;
            Emp.CodEmpresaCad = Convert.ToInt32("0" + txtLojaOrigem.Text);
            Emp.Crediario = chkCrediario.Checked ? 1 : 0;
            Emp.JurosApos= Convert.ToInt32("0" + txtJurosApos.Text);
        }

        private void CalcularContasEmpresa()
        {
            var op = HttpContextHelper.DAL.Convenio.GetSaldo(Convert.ToInt32(txtCodigo.Text));
            // The "F" format shows fixed-point with the culture's default decimals, usually two.
            txtSaldoTot.Text = op.Limite.ToString("F");
            txtTotCom.Text = op.Compras.ToString("F");
            txtValProxF.Text = HttpContextHelper.DAL.Convenio.GetProxFatura(Convert.ToInt32(txtCodigo.Text)).ToString("F");
            // The available balance is limit minus purchases: 1000 - 250.5 gives 749.50.
            txtSaldo.Text = (op.Limite - op.Compras).ToString("F");
        }

        private void Limpar()
        {
            // Emp is replaced before unloading, so every control shows a fresh object's values.
            Emp = new EvveTia.Classes.Convenio.Convenio();
            DescarregarEstrutura();
        }

        private void DescarregarEstrutura()
        {
            txtCodigo.Text = Convert.ToString(Emp.CodConvenio);
            txtCodPessoa.Text = Convert.ToString(Emp.CodPessoa);
            txtRazao.Text = Emp.BPessoa.Nome;
            txtEnd.Text = Emp.BPessoa.Endereco;
            // If the UF or city code is not among the list items, setting SelectedValue throws
            // ArgumentOutOfRangeException. The empty catch then keeps the current selections and
            // lets the remaining fields load.
            try
            {
                cmbUf.SelectedValue = Emp.BPessoa.UF;
                // The city list is rebound for the loaded state before the city code can be
                // selected from it; the list on screen may be another state's.
                {
                    cmbCidade.DataSource = HttpContextHelper.DAL.Cidades.ListarCidades(cmbUf.Text);
                    cmbCidade.DataBind();
                }
                // A city code of zero or less selects nothing.
                if (Emp.BPessoa.CodCidade > 0)
                    cmbCidade.SelectedValue = Emp.BPessoa.CodCidade.ToString();

            }
            catch { }
            txtCnpj.Text = Emp.BPessoa.Cpf;
            txtTelefone.Text = Emp.BPessoa.TelFixo;
            txtFax.Text = Emp.BPessoa.TelCelular;
            txtContato.Text = Emp.Contato;
            txtlimiteG.Text = Emp.LimiteGeral.ToString("F");
            txtFechamento.Text = Emp.Fechamento.ToString();
            txtJuros.Text= Emp.TaxaJuros.ToString("F");
            txtJurosApos.Text = Emp.JurosApos.ToString();
            chkCrediario.Checked = (Emp.Crediario == 1);
            if(Emp.Vencimento!=null)
            {
                // Only the part before the first '|' is shown, so "10|20" displays "10".
                // CarregarEstrutura writes back only that box's text.
                string[] data = Emp.Vencimento.Split(Convert.ToChar("|"));
                txtVenc1.Text= data[0];
            }
            CmbStatus.Text = Emp.Status;
            txtObs.Text = Emp.Motivo;
            txtLojaOrigem.Text = Emp.CodEmpresaCad.ToString();
            // The totals need a positive person code, and they read txtCodigo, which is set above.
            if (Emp.CodPessoa > 0)
                CalcularContasEmpresa();
        }

        protected void Timer1_Tick(object sender, EventArgs e)
        {
            if (HttpContextHelper.Comunicacao.RetornoConsulta != null)
            {
                // The timer is stopped and RetornoConsulta cleared, so the chosen record loads
                // only once rather than on every later tick.
                Timer1.Enabled = false;
                Emp = HttpContextHelper.DAL.Convenio.Buscar(Convert.ToInt32(HttpContextHelper.Comunicacao.RetornoConsulta));
                HttpContextHelper.Comunicacao.RetornoConsulta = null;
                DescarregarEstrutura();
            }
        }

        protected void tolSair_Click(object sender, ImageClickEventArgs e)
        {
            Response.Redirect("~/Default.aspx");
        }

        protected void cmdCompras_Click(object sender, EventArgs e)
        {
            HttpContextHelper.Comunicacao.CodigoConveniado = 0;
            // The code is passed through the shared Comunicacao object to the page opened by the
            // script. A blank code throws here.
            HttpContextHelper.Comunicacao.CodigoEmpresa = Convert.ToInt32(txtCodigo.Text);
            ScriptManager.RegisterStartupScript(this, GetType(), "ok", "AbrirJanela('WebComprasDetalhes.aspx');", true);
        }

        private void ExportarPdf()
        {
        }
        protected void CmdFuncionarios_Click(object sender, EventArgs e)
        {
            DtReports ds = new DtReports();
            // A blank code yields 0 for the company list, while BuscarCom receives the raw text.
            ds.Empresas.Load(HttpContextHelper.DAL.Convenio.Listar(Convert.ToInt32("0" + txtCodigo.Text)));
            ds.Conveniados.Load(HttpContextHelper.DAL.Conveniados.BuscarCom(txtCodigo.Text, 0));
            oReport.Load(Server.MapPath("~/Relatorios/ConveniadosEmpresa.rpt"));
            // Both the dataset and the bound report are stored for WebRelatorio.aspx. The
            // timestamp in the window name makes each click open its own window.
            HttpContextHelper.Comunicacao.DtRepot = ds;
            oReport.SetDataSource(ds);
            HttpContextHelper.Comunicacao.dtr = oReport;
            ScriptManager.RegisterStartupScript(this, GetType(), "Ok", "AbrirJanela3('WebRelatorio.aspx','RelConv" + DateTime.Now.ToString("ddMMyyyyHHmmss") + "',800,600);", true);
        }

        protected void CmdFechar_Click(object sender, EventArgs e)
        {
            // A company must be loaded; otherwise nothing is shown.
            if (txtCodigo.Text == null || txtCodigo.Text.Trim() == "")
            {
                return;
            }
            lblFFat.Visible = true;
            DtFech.Visible = true;
            CmdOk.Visible = true;
            // The proposed closing date is written as dd/MM/yyyy, and the user may edit it before
            // pressing CmdOk.
            DtFech.Text = EvveTia.Classes.Convenio.Convenio.GetDataProximoFechamento(Convert.ToInt32(txtCodigo.Text)).ToString("dd/MM/yyyy");
        }

        protected void CmdOk_Click1(object sender, EventArgs e)
        {
            // This handler builds its own ReportDocument instead of using the oReport field.
            ReportDocument oReport1 = new CrystalDecisions.CrystalReports.Engine.ReportDocument();
            DtReports ds = new DtReports();
            ds.Empresas.Load(HttpContextHelper.DAL.Convenio.Listar(Convert.ToInt32("0" + txtCodigo.Text)));
            ds.Conveniados.Load(HttpContextHelper.DAL.Conveniados.BuscarCom(txtCodigo.Text, 0));
            // Convert.ToDateTime parses with the current culture, which must accept the dd/MM/yyyy
            // text written by CmdFechar_Click. The Compras table holds the rows returned by
            // FecharFatura for this code and date.
            ds.Compras.Load(HttpContextHelper.DAL.FaturasConvenio.FecharFatura(Convert.ToInt32(txtCodigo.Text), Convert.ToDateTime(DtFech.Text)));

            oReport1.Load(Server.MapPath("~/Relatorios/ComprasConveniado.rpt"));
            HttpContextHelper.Comunicacao.DtRepot = ds;
            oReport1.SetDataSource(ds);
            HttpContextHelper.Comunicacao.dtr = oReport1;
            ScriptManager.RegisterStartupScript(this, GetType(), "Ok", "AbrirJanela3('WebRelatorio.aspx','FFAT" + DateTime.Now.ToString("ddMMyyyyHHmmss") + "',800,600);", true);
        }

        protected void cmbUf_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The cities are rebound for the new state without selecting one explicitly.
            cmbCidade.DataSource = HttpContextHelper.DAL.Cidades.ListarCidades(cmbUf.Text);
            cmbCidade.DataBind();
        }

        protected void LinkButton1_Click(object sender, EventArgs e)
        {
            // The same company code is stored under both session keys before the redirect.
            Session["Empresa"] = Convert.ToInt32(txtCodigo.Text);
            Session["CodConv"] = Session["Empresa"];
            Response.Redirect("~/Emp/AdmEmpresa.aspx");
        }

        protected void BtnGravar_Click(object sender, EventArgs e)
        {
            // Validation must come first, because CarregarEstrutura converts the limit without a
            // fallback.
            if (!validador()) return;

            CarregarEstrutura();
            HttpContextHelper.DAL.Convenio.Gravar(Emp);
            // After saving, the form is reset to a new record.
            Limpar();
        }

        protected void BtnExcluir_Click(object sender, EventArgs e)
        {
            // CarregarEstrutura also runs here, so the other fields must still parse. Excluir
            // receives the person code, not the company code, and a code of 0 deletes nothing.
            if (string.IsNullOrEmpty(txtCodPessoa.Text)) return;
            CarregarEstrutura();
            if (Emp.CodPessoa > 0)
            {
                HttpContextHelper.DAL.Convenio.Excluir(Emp.CodPessoa);
                Limpar();
            }
        }

        protected void BtnPesquisar_Click(object sender, EventArgs e)
        {
            // UpdatePanel1.Update forces the panel to refresh in this partial postback.
            UpdatePanel1.Update();
            WebConvenio.Classes.Comunicacao aux= HttpContextHelper.Comunicacao;
            // A stale result is cleared before the timer starts, so the first tick cannot load an
            // earlier selection.
            aux.RetornoConsulta = null;
            Timer1.Enabled = true;
            DataTable dt = new DataTable();
            dt.Load(HttpContextHelper.DAL.Convenio.Listar());
            aux.ReadConsulta = dt;
            // The modal lists every record and displays the RazaoSocial column.
            aux.SourceMenber = "RazaoSocial";
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirModal();", true);
        }

        protected void BtnSair_Click(object sender, EventArgs e)
        {
            Response.Redirect("~/Default.aspx");
        }
    }
}
