/*
 * Maintains conveniado records, each pairing a person (BPessoa) with a convenio, a limit,
 * purchases and a status. A record reaches the form either by typing its code or through the
 * search modal, whose result Timer1 polls from the shared Comunicacao; DescarregarEstrutura then
 * copies it into the controls. Saving goes the other way: CarregarEstrutura rebuilds the object
 * from the controls before the DAL call. After a save or a delete the form is cleared and
 * Session["ConsultCli"] is refilled.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Drawing;
using WebConvenio.Classes;
using EvveTia;
using EvveTia.Classes.Config;
using System.Data;

namespace WebConvenio.Adm
{    
    public partial class WebCadCliente : System.Web.UI.Page
    {     
        /// <summary>
        /// A new page instance is built for every request, so this object lives for one postback
        /// only; anything to be saved must be rebuilt from the controls.
        /// </summary>
        EvveTia.Classes.Convenio.Conveniados _conveniados  = new EvveTia.Classes.Convenio.Conveniados();
        protected void Page_Load(object sender, EventArgs e)
        {
            // Lists are bound only on the first request, so postbacks keep the user's choices.
            // Cities load after UF "GO" is set because CarregarCidades reads cmbUf.Text.
            if (IsPostBack) return;
            CarregarUfs();
            cmbUf.SelectedValue = "GO";
            CarregarCidades();
            cmbCidade.SelectedValue = "5208707";
        }
       
        /// <summary>
        /// Also binds the company combo, showing RazaoSocial and holding CodConvenio as its value.
        /// </summary>
        private void CarregarUfs()
        {
            cmbUf.DataTextField = "Uf";
            cmbUf.DataValueField = "Uf";
            cmbUf.DataSource = HttpContextHelper.DAL.Cidades.ListarUfs();
            cmbUf.DataBind();                                
            cmbEmp.TextField = "RazaoSocial";
            cmbEmp.ValueField = "CodConvenio";
            cmbEmp.DataSource = HttpContextHelper.DAL.Convenio.Listar();
            cmbEmp.DataBind();
            
            
        }

        /// <summary>
        /// Reads the UF from cmbUf.Text, so the UF list must already be bound and selected; it runs
        /// again whenever the UF changes.
        /// </summary>
        private void CarregarCidades()
        {
            cmbCidade.DataTextField = "Nome";
            cmbCidade.DataValueField = "CodMunicipio";
            cmbCidade.DataSource = HttpContextHelper.DAL.Cidades.ListarCidades(cmbUf.Text);
            cmbCidade.DataBind();
           
        }

        /// <summary>
        /// Empty code, purchases and birth-date boxes get "0", "0" and "01/01/2012" so the
        /// conversions have input. The code is copied into BPessoa so both parts carry the same
        /// key.
        /// </summary>
        private void CarregarEstrutura()
        {
            if (string.IsNullOrEmpty(txtCodigo.Text)) txtCodigo.Text = "0";                                            
            if (string.IsNullOrEmpty(txtCompras.Text)) txtCompras.Text = "0";
            if (string.IsNullOrEmpty(txtDataNasc.Text)) txtDataNasc.Text = "01/01/2012";
            _conveniados.CodPessoa            = Convert.ToInt32(txtCodigo.Text);
            _conveniados.BPessoa.CodPessoa    = _conveniados.CodPessoa;
            _conveniados.CodConvenio          = Convert.ToInt32(txtcodEmp.Text);
            _conveniados.BPessoa.Nome         = txtNome.Text.ToUpper();
            _conveniados.BPessoa.Endereco     = txtEnd.Text;              
            _conveniados.BPessoa.CodCidade    = Convert.ToInt32(cmbCidade.SelectedValue);                                         
            _conveniados.BPessoa.UF           = cmbUf.Text;
            _conveniados.BPessoa.Cpf          = txtCpf.Text;
            _conveniados.BPessoa.TelFixo      = txtTelefone.Text;
            _conveniados.BPessoa.Bairro = txtBairro.Text;
            _conveniados.Status               = CmbStatus.Text;
            _conveniados.MtvBloqueio          = txtObs.Text;
            _conveniados.Credito              = Convert.ToSingle(txtLimite.Text);
            _conveniados.Matricula            = txtInscr.Text;
            _conveniados.Compras              = Convert.ToSingle(txtCompras.Text);          
            _conveniados.BPessoa.DataNascimento = Convert.ToDateTime(txtDataNasc.Text);                                   
            
            
        }
        /// <summary>
        /// If the first block fails it returns at once, leaving the remaining fields and the panel
        /// untouched. The second block swallows failures, so a UF or city that can't be selected
        /// doesn't stop the rest.
        /// </summary>
        private void DescarregarEstrutura()
        {
            try
            {
                txtCodigo.Text     = Convert.ToString(_conveniados.CodPessoa);
                txtcodEmp.Text     = Convert.ToString(_conveniados.CodConvenio);
                if (_conveniados.CodConvenio > 0) cmbEmp.Value = txtcodEmp.Text;
                
                txtNome.Text       = _conveniados.BPessoa.Nome;
                txtEnd.Text        = _conveniados.BPessoa.Endereco;
            }
            catch { return; }

            try
            {
                cmbUf.SelectedValue = _conveniados.BPessoa.UF;
                { 
                // The city list depends on the UF, so it is rebound for the record's UF before its
                // city is selected.
                cmbCidade.DataSource = HttpContextHelper.DAL.Cidades.ListarCidades(cmbUf.Text);
                cmbCidade.DataBind();
                }
                if (_conveniados.BPessoa.CodCidade > 0)
                    cmbCidade.SelectedValue = _conveniados.BPessoa.CodCidade.ToString();
            }
            catch
            {
            }            
            txtCpf.Text        = _conveniados.BPessoa.Cpf;
            txtTelefone.Text   = _conveniados.BPessoa.TelFixo;
            CmbStatus.Text     = _conveniados.Status;
            txtObs.Text        = _conveniados.MtvBloqueio;
            // Amounts use the "F" fixed-point format; the date uses dd/MM/yyyy, the same shape as
            // CarregarEstrutura's default.
            txtLimite.Text     = _conveniados.Credito.ToString("F");
            txtInscr.Text      = _conveniados.Matricula;
            txtCompras.Text    = _conveniados.Compras.ToString("F");
            txtSaldo.Text      = _conveniados.Saldo.ToString("F");
            txtDataNasc.Text   = _conveniados.BPessoa.DataNascimento.ToString("dd/MM/yyyy");
            txtBairro.Text     = _conveniados.BPessoa.Bairro;
            UpdatePanel1.Update();

            
        }     


        private void Limpar()
        {
            _conveniados = new EvveTia.Classes.Convenio.Conveniados();
            DescarregarEstrutura();
           
           
        }

        /// <summary>
        /// Does nothing until RetornoConsulta holds a code. The code is then loaded, and
        /// RetornoConsulta is nulled before display so the next tick doesn't reload it.
        /// </summary>
        protected void Timer1_Tick(object sender, EventArgs e)
        {
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            if (comunicacao.RetornoConsulta == null) { return; }

            _conveniados = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(comunicacao.RetornoConsulta));
            comunicacao.RetornoConsulta = null;          
            DescarregarEstrutura();
            Timer1.Enabled = false;
        }

        protected void CmdVizual_Click(object sender, EventArgs e)
        {
            // Hands the code to the details page through the shared Comunicacao, then opens that
            // page with the client AbrirJanela script.
            HttpContextHelper.Comunicacao.CodigoConveniado = Convert.ToInt32(txtCodigo.Text);
            ScriptManager.RegisterStartupScript(this, this.GetType(), "ok", "AbrirJanela('WebComprasDetalhes.aspx');", true);

        }

        protected void cmbEmp_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtcodEmp.Text = cmbEmp.Value.ToString();
           
        }

        protected void cmbUf_SelectedIndexChanged(object sender, EventArgs e)
        {
            CarregarCidades();
           
        }

        protected void txtcodEmp_TextChanged(object sender, EventArgs e)
        {
            cmbEmp.Value = txtcodEmp.Text;
           
        }

        protected void txtCodigo_TextChanged(object sender, EventArgs e)
        {
            _conveniados = HttpContextHelper.DAL.Conveniados.Buscar(Convert.ToInt32(txtCodigo.Text));
            DescarregarEstrutura();         
                   
        }

        /// <summary>
        /// Gives each failing box a red border and succeeds only if none is red. The limit must be
        /// non-empty and pass IsNumeric, because Convert.ToSingle reads it.
        /// </summary>
        public bool validar()
        {
            txtcodEmp.BorderColor = string.IsNullOrEmpty(txtcodEmp.Text.Trim()) ? Color.Red : Color.Empty;
            txtNome.BorderColor = string.IsNullOrEmpty(txtNome.Text.Trim()) ? Color.Red : Color.Empty;
            txtEnd.BorderColor = string.IsNullOrEmpty(txtEnd.Text.Trim()) ? Color.Red : Color.Empty;
            txtLimite.BorderColor = !string.IsNullOrEmpty(txtLimite.Text.Trim()) && txtLimite.Text.IsNumeric() ? Color.Empty : Color.Red;
            txtEnd.BorderColor = string.IsNullOrEmpty(txtEnd.Text.Trim()) ? Color.Red : Color.Empty;

            return txtcodEmp.BorderColor != Color.Red && txtNome.BorderColor != Color.Red && txtEnd.BorderColor != Color.Red && txtLimite.BorderColor != Color.Red &&txtEnd.BorderColor != Color.Red;
         
        }


        
        protected void BtnGravar_Click(object sender, EventArgs e)
        {
            // Validation comes first. After Gravar, a positive CodPessoa triggers a balance
            // update; then the form is cleared and the cached search list is replaced.
            if (!validar()) return;
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            CarregarEstrutura();      
            HttpContextHelper.DAL.Conveniados.Gravar(_conveniados);
            if (_conveniados.CodPessoa > 0) EvveTia.Classes.Convenio.ComprasConvenio.AtualizaSaldoConveniado(_conveniados.CodPessoa);                      
            Limpar();
            comunicacao.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta();
            Session.Add("ConsultCli",comunicacao.ReadConsulta);
        }

        protected void BtnExcluir_Click(object sender, EventArgs e)
        {
            // An empty code, or one of 0 or below, deletes nothing; a cleared form is therefore a
            // no-op.
            if (string.IsNullOrEmpty(txtCodigo.Text) || Convert.ToInt32(txtCodigo.Text) <= 0) return;
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            HttpContextHelper.DAL.Conveniados.Excluir(Convert.ToInt32(txtCodigo.Text));       
            Limpar();
            comunicacao.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta();
            Session.Add("ConsultCli", comunicacao.ReadConsulta);
        }

        protected void BtnPesquisar_Click(object sender, EventArgs e)
        {
            UpdatePanel1.Update();
            Comunicacao comunicacao = HttpContextHelper.Comunicacao;
            comunicacao.RetornoConsulta = null;
            Timer1.Enabled = true;
            // The DAL is queried here only when the Session cache is empty; saves and deletes
            // refill the cache themselves.
            if (Session["ConsultCli"] != null)
                comunicacao.ReadConsulta = (DataTable) Session["ConsultCli"];
            else
            {
                comunicacao.ReadConsulta = HttpContextHelper.DAL.Conveniados.ListarConsulta();
                Session.Add("ConsultCli", comunicacao.ReadConsulta);

            }            
            
            // RetornoConsulta was cleared and Timer1 enabled above, so the tick ignores any
            // earlier result and waits for a new one after AbrirModal runs.
            comunicacao.SourceMenber = "Nome";
            ScriptManager.RegisterStartupScript(this, this.GetType(), "Ok", "AbrirModal();", true);           

        }


       
        protected void BtnSair_Click(object sender, EventArgs e)
        {
            Response.Redirect("~/Default.aspx");
        }
    }
}
