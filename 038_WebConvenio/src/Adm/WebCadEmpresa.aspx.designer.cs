namespace WebConvenio.Adm
{
    public partial class WebCadEmpresa
    {
        protected global::DevExpress.Web.ASPxButton BtnGravar;
        protected global::DevExpress.Web.ASPxButton BtnExcluir;
        protected global::DevExpress.Web.ASPxButton BtnPesquisar;
        protected global::DevExpress.Web.ASPxButton BtnSair;
        protected global::System.Web.UI.UpdatePanel UpdatePanel1;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.TextBox txtCodigo;
        protected global::System.Web.UI.WebControls.Label Label20;
        protected global::System.Web.UI.WebControls.TextBox txtCodPessoa;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.WebControls.TextBox txtRazao;
        protected global::System.Web.UI.WebControls.Label Label3;
        protected global::System.Web.UI.WebControls.TextBox txtCnpj;
        protected global::System.Web.UI.WebControls.Label Label22;
        protected global::System.Web.UI.WebControls.TextBox txtLojaOrigem;
        protected global::System.Web.UI.WebControls.Label Label5;
        protected global::System.Web.UI.WebControls.TextBox txtEnd;
        protected global::System.Web.UI.WebControls.Label Label6;
        protected global::System.Web.UI.WebControls.DropDownList cmbUf;
        protected global::System.Web.UI.WebControls.Label Label7;
        protected global::System.Web.UI.WebControls.DropDownList cmbCidade;
        protected global::System.Web.UI.WebControls.Label Label8;
        protected global::System.Web.UI.WebControls.TextBox txtContato;
        protected global::System.Web.UI.WebControls.Label Label14;
        protected global::System.Web.UI.WebControls.TextBox txtlimiteG;
        protected global::System.Web.UI.WebControls.Label Label9;
        protected global::System.Web.UI.WebControls.TextBox txtTelefone;
        protected global::System.Web.UI.WebControls.Label Label15;
        protected global::System.Web.UI.WebControls.TextBox txtFax;
        protected global::System.Web.UI.WebControls.Label Label16;
        protected global::System.Web.UI.WebControls.TextBox txtVenc1;
        protected global::System.Web.UI.WebControls.Label Label17;
        protected global::System.Web.UI.WebControls.TextBox txtFechamento;
        protected global::System.Web.UI.WebControls.Label Label21;
        protected global::System.Web.UI.WebControls.TextBox txtJuros;
        protected global::System.Web.UI.WebControls.CheckBox chkCrediario;
        protected global::System.Web.UI.WebControls.Label Label24;
        protected global::System.Web.UI.WebControls.TextBox txtJurosApos;
        protected global::System.Web.UI.WebControls.Label Label10;
        protected global::System.Web.UI.WebControls.DropDownList CmbStatus;
        protected global::System.Web.UI.WebControls.TextBox txtObs;
        protected global::DevExpress.Web.ASPxRoundPanel ASPxRoundPanel1;
        protected global::System.Web.UI.WebControls.Label Label25;
        protected global::System.Web.UI.WebControls.TextBox txtSaldoTot;
        protected global::System.Web.UI.WebControls.Label Label26;
        protected global::System.Web.UI.WebControls.TextBox txtTotCom;
        protected global::System.Web.UI.WebControls.Label Label27;
        protected global::System.Web.UI.WebControls.TextBox txtSaldo;
        protected global::System.Web.UI.WebControls.Label Label28;
        protected global::System.Web.UI.WebControls.TextBox txtValProxF;
        protected global::System.Web.UI.WebControls.LinkButton CmdFechar;
        protected global::System.Web.UI.WebControls.Label lblFFat;
        protected global::System.Web.UI.WebControls.TextBox DtFech;
        protected global::System.Web.UI.WebControls.LinkButton CmdOk;
        protected global::System.Web.UI.WebControls.Label Label29;
        protected global::System.Web.UI.WebControls.LinkButton cmdCompras;
        protected global::System.Web.UI.WebControls.LinkButton CmdFuncionarios;
        protected global::System.Web.UI.WebControls.LinkButton LinkButton2;
        protected global::System.Web.UI.Timer Timer1;
    }
}
