/*
 * Back-office page for creating, editing and deleting a purchase record (ComprasConvenio) together
 * with the member it belongs to (Conveniados). DescarregarEstrutura fills the form from two
 * per-request objects, and CarregarEstrutura reads the form back into the purchase before an
 * update. Lookups that need a user choice open a client modal and share the
 * HttpContextHelper.Comunicacao object with it. The handler clears RetornoConsulta, sets
 * ReadConsulta and SourceMenber, and enables a timer whose tick polls until RetornoConsulta is
 * filled. Timer1 serves purchase searches and Timer2 serves member searches.
 */
using DevExpress.Web;
using System;
using System.Web;
using System.Web.UI;
using System.Data;
using System.Web.UI.WebControls;
using System.Drawing;
using EvveTia.Classes.Convenio;
using EvveTia.Classes.Config;
using WebConvenio.Classes;

namespace WebConvenio.Adm
{
    public partial class WebCompras : System.Web.UI.Page
    {
        /// <summary>
        /// Both objects are rebuilt with each request's page instance, so they hold data only after
        /// a handler in the same request loads them. Limpar replaces them with new ones.
        /// </summary>
        Conveniados _conveniados = new Conveniados();
        ComprasConvenio _comprasConvenio = new ComprasConvenio();
        

        protected void Page_Load(object sender, EventArgs e)
        {            
            // Postbacks keep the form state, so the company list is bound and the form cleared
            // only on the first request.
            if (IsPostBack) return;
            CarregarEmpresa();
            Limpar();
        }



        private void CarregarEmpresa()
        {
            cmbEmp.TextField = "RazaoSocial";
            cmbEmp.ValueField = "CodConvenio";
            cmbEmp.DataSource = HttpContextHelper.DAL.Convenio.Listar();
            cmbEmp.DataBind();
        }
        private void CarregarEstrutura()
        {
            _comprasConvenio.Autorizacao = Convert.ToInt64(txtAutori.Text);
            _comprasConvenio.CodPessoa = Convert.ToInt32(txtConv.Text);
            _comprasConvenio.CodEmpresa = Convert.ToInt32(txtEmp.Text);
            // After DescarregarEstrutura, txtParcela shows "n/total", so only its first character
            // is parsed: "2/3" gives Parcela 2.
            _comprasConvenio.Parcela = Convert.ToInt32(txtParcela.Text.Substring(0,1));
            _comprasConvenio.Valor = txtValor.Text.ToDecimal();
            _comprasConvenio.Status = CmbStatus.SelectedValue;
            _comprasConvenio.Data = Convert.ToDateTime(txtVenc.Text);
            _comprasConvenio.DataVencimento = Convert.ToDateTime(txtVenc.Text);

            // Store comes from the current DAL and the terminal is fixed at 12, whatever txtLoja
            // and txtTerm show.
            _comprasConvenio.Loja = HttpContextHelper.DAL.LojaAtual;
            _comprasConvenio.Terminal = 12;
                       
        }
        private void DescarregarEstrutura()
        {
            txtAutori.Text = _comprasConvenio.Autorizacao.ToString();
            txtConv.Text = _comprasConvenio.CodPessoa.ToString();            
            txtTerm.Text = _comprasConvenio.Terminal.ToString();
            txtLoja.Text = _comprasConvenio.Loja.ToString();
            txtValor.Text = _comprasConvenio.Valor.ToString("F");
            CmbStatus.Text = _comprasConvenio.Status;
            txtParcela.Text = _comprasConvenio.Parcela.ToString() + "/" + _comprasConvenio.TotParc.ToString();
            txtEmissao.Text = _comprasConvenio.Data.ToString("dd/MM/yyyy");
            txtVenc.Text = _comprasConvenio.DataVencimento.ToString("dd/MM/yyyy");

            // txtEmp always gets the member's CodConvenio. The combo moves only when both the
            // member's CodConvenio and the purchase's CodEmpresa are above zero; if either is
            // zero, the combo keeps its current value.
            txtEmp.Text = _conveniados.CodConvenio.ToString();
            if (_conveniados.CodConvenio > 0)
            { 
                if (_comprasConvenio.CodEmpresa > 0)
                {
                    cmbEmp.Value = _conveniados.CodConvenio.ToString();
                }
            }
            
            txtNome.Text = _conveniados.BPessoa.Nome;
        }


        private void Limpar()
        {
            _conveniados = new Conveniados();
            _comprasConvenio = new ComprasConvenio();
            DescarregarEstrutura();
            // Runs after DescarregarEstrutura so the due date of the new, empty purchase is
            // replaced by today's date.
            txtVenc.Text = DateTime.Now.ToString("dd/MM/yyyy");

        }
        protected void LinkButton1_Click(object sender, EventArgs e)
        {
            MultiView1.ActiveViewIndex = 0;
        }

        protected void LinkButton2_Click(object sender, EventArgs e)
        {
            
            UpdatePanel1.Update();

            Comunicacao obj = HttpContextHelper.Comunicacao;

            // RetornoConsulta is cleared before the timer starts so Timer1_Tick cannot pick up an
            // earlier selection.
            obj.RetornoConsulta = null;
            obj.SourceMenber = "Autorizacao";
            Timer1.Enabled = true;

            obj.ReadConsulta = HttpContextHelper.DAL.ComprasConvenio.BuscaCompras(Convert.ToInt32(txtCodConv.Text), Convert.ToDateTime(dtDe.Text), Convert.ToDateTime(dtAte.Text), "%");

            // The modal opens on the client once this partial response loads. Its choice is
            // expected in RetornoConsulta, which Timer1_Tick polls.
            ScriptManager.RegisterStartupScript(this, GetType(), "Ok", "AbrirModal();", true);
        }


        protected void Timer1_Tick(object sender, EventArgs e)
        {
            Comunicacao obj = HttpContextHelper.Comunicacao;

            // Nothing has been chosen yet, so the timer stays enabled and ticks again.
            if (obj.RetornoConsulta == null) return;

            // The chosen value is used as the purchase key. The member is then fetched by that
            // purchase's CodPessoa, so the purchase must be loaded first.
            _comprasConvenio = HttpContextHelper.DAL.ComprasConvenio.BuscarComp(Convert.ToString(obj.RetornoConsulta));
            _conveniados = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(_comprasConvenio.CodPessoa));
            
            // Clearing the value before the timer is disabled stops the same selection from being
            // loaded twice.
            obj.RetornoConsulta = null;

            DescarregarEstrutura();
            Timer1.Enabled = false;
            MultiView1.ActiveViewIndex = 0;


        }


        protected void txtAutori_TextChanged(object sender, EventArgs e)
        {
            Comunicacao obj = HttpContextHelper.Comunicacao;            
            DataTable tabela = new System.Data.DataTable();
            UpdatePanel1.Update();
            obj.RetornoConsulta = null;

            tabela.Load(HttpContextHelper.DAL.ComprasConvenio.BuscaAutorizacao(Convert.ToInt32(txtAutori.Text)));
            // If several rows share one authorization number, the table goes to the modal for a
            // choice, which Timer1_Tick then polls. One row or none is handled here.
            if (tabela.Rows.Count > 1) 
            {
                Timer1.Enabled = true;
                obj.ReadConsulta = tabela;
                obj.SourceMenber = "Autorizacao";
                ScriptManager.RegisterStartupScript(this, GetType(), "Ok", "AbrirModal();", true);
            }
            else
            {

              

                // With zero rows, Rows[0] throws, and any lookup failure also lands in the catch.
                // The catch shows an empty purchase instead of an error.
                try
                {
                    _comprasConvenio = HttpContextHelper.DAL.ComprasConvenio.BuscarComp(Convert.ToString(tabela.Rows[0].ItemArray[0]));
                    _conveniados = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(_comprasConvenio.CodPessoa));
                    
                }
                catch
                {
                    _comprasConvenio = new ComprasConvenio();
                }
                DescarregarEstrutura();
            }
        }



        protected void txtConv_TextChanged(object sender, EventArgs e)
        {
            Conveniados conta = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(txtConv.Text));
            txtNome.Text = conta.BPessoa.Nome;
            // A member with CodConvenio 0 leaves the combo unchanged, while txtCodConv still
            // receives the 0.
            if (conta.CodConvenio > 0) cmbEmp.Value = conta.CodConvenio.ToString();
            txtCodConv.Text = conta.CodConvenio.ToString();
            // Picking a member starts a new entry, with the due date set to today and the parcela
            // set to 1.
            txtVenc.Text = DateTime.Now.ToString("dd/MM/yyyy");
            txtParcela.Text = "1";
        }

        protected void LinkButton5_Click(object sender, EventArgs e)
        {
            UpdatePanel1.Update();

            Comunicacao obj = HttpContextHelper.Comunicacao;

            obj.RetornoConsulta = null;
            Timer2.Enabled = true;

            // The member list is fetched once per session and cached under "ConsultCli"; later
            // searches in the session reuse the cached table.
            if (Session["ConsultCli"] != null)
                obj.ReadConsulta = (DataTable)Session["ConsultCli"];
            else
            {
                obj.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta();
                Session["ConsultCli"] = obj.ReadConsulta;
            }
            obj.SourceMenber = "Nome";

            ScriptManager.RegisterStartupScript(this, GetType(), "Ok", "AbrirModal();", true);
        }

        protected void Timer2_Tick(object sender, EventArgs e)
        {
            Comunicacao obj = HttpContextHelper.Comunicacao;

            if (obj.RetornoConsulta == null) return;
            // The returned value is a member key, and that member's CodPessoa is written to
            // txtConv.
            txtConv.Text = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(obj.RetornoConsulta)).CodPessoa.ToString();
            obj.RetornoConsulta = null;
            Timer2.Enabled = false;
            // Setting Text in code does not raise TextChanged, so the handler is called directly
            // to fill the name, company and entry defaults.
            txtConv_TextChanged(txtConv, null);
        }

        /// <summary>
        /// The combo and txtEmp mirror each other, and a change on either side updates the other.
        /// </summary>
        protected void cmbEmp_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtEmp.Text = cmbEmp.Value.ToString();
        }

        protected void txtEmp_TextChanged(object sender, EventArgs e)
        {
            cmbEmp.Value = txtEmp.Text;
        }
        /// <summary>
        /// Marks txtConv, txtParcela and txtVenc red when empty, and also when the first two are
        /// not numeric; txtConv additionally rejects "0". The result also checks txtAutori, txtEmp
        /// and txtValor, whose borders this method does not set, so those fields block saving only
        /// if they are already red.
        /// </summary>
        public bool validador()
        {
            txtConv.BorderColor = !string.IsNullOrEmpty(txtConv.Text.Trim()) && txtConv.Text.IsNumeric() && txtConv.Text != "0"
                ? Color.Empty
                : Color.Red;

            txtParcela.BorderColor = !string.IsNullOrEmpty(txtParcela.Text.Trim()) && txtParcela.Text.IsNumeric()
                ? Color.Empty
                : Color.Red;

            txtVenc.BorderColor = !string.IsNullOrEmpty(txtVenc.Text.Trim())
                ? Color.Empty
                : Color.Red;


            return
                txtAutori.BorderColor != Color.Red &&
                txtConv.BorderColor != Color.Red &&
                txtEmp.BorderColor != Color.Red &&
                txtParcela.BorderColor != Color.Red &&
                txtValor.BorderColor != Color.Red &&
                txtVenc.BorderColor != Color.Red;
        }

        protected void BtnGravar_Click(object sender, EventArgs e)
        {
            if (!validador()) return;


            // An authorization of "0" is treated as empty, so the save takes the new-purchase
            // branch.
            if (txtAutori.Text == "0") txtAutori.Text = "";

            string numauto;
            if (string.IsNullOrEmpty(txtAutori.Text))
            {
                // A new purchase takes TotParc from the whole txtParcela text (txtConv_TextChanged
                // sets it to "1"), CodEmpresa from txtLoja, status "A" and terminal 12.
                _comprasConvenio = new ComprasConvenio
                {
                    CodPessoa = Convert.ToInt32(txtConv.Text),
                    DataVencimento = Convert.ToDateTime(txtVenc.Text),
                    Data = Convert.ToDateTime(txtEmissao.Text),
                    TotParc = Convert.ToInt32(txtParcela.Text),
                    Valor = txtValor.Text.ToDecimal(),
                    CodEmpresa = Convert.ToInt32(txtLoja.Text),
                    Status = "A",
                    Loja = HttpContextHelper.DAL.LojaAtual,
                    Terminal = 12

                };


                // The new authorization number comes back through numauto for the message.
                HttpContextHelper.DAL.ComprasConvenio.GravarCompraForc(_comprasConvenio, Convert.ToDateTime(txtEmissao.Text), out numauto);

            }
            else
            {
                // An existing purchase is read from the form and updated. numauto stays empty, so
                // the message shows no number.
                CarregarEstrutura();
                HttpContextHelper.DAL.ComprasConvenio.AtualizaCompra(_comprasConvenio);
                numauto = "";
            }

            lblMensagem.Text = "Autorização:" + numauto;
            

            // The form is cleared after the message is set, so only the message remains visible.
            Limpar();


            
            
        }

        protected void BtnExcluir_Click(object sender, EventArgs e)
        {
            
            // Deletion needs an authorization. The member, the authorization and the first
            // character of txtParcela identify the installment. The form is cleared either way.
            if (!string.IsNullOrEmpty(txtAutori.Text))
            {
                HttpContextHelper.DAL.ComprasConvenio.ExcluirAutorizacao(Convert.ToInt32(txtConv.Text), Convert.ToInt32(txtAutori.Text), Convert.ToInt32(txtParcela.Text.Substring(0, 1)));                
            }
            

            Limpar();
        }

        protected void BtnPesquisar_Click(object sender, EventArgs e)
        {
            // Shows the second view; LinkButton1 and a completed Timer1 search return to the first
            // view.
            MultiView1.ActiveViewIndex = 1;
        }

        protected void BtnSair_Click(object sender, EventArgs e)
        {
            Response.Redirect("~/Default.aspx");
        }
    }
}
