namespace WebConvenio.Adm
{
    public partial class WebCadCliente
    {
        protected global::DevExpress.Web.ASPxButton BtnGravar;
        protected global::DevExpress.Web.ASPxButton BtnExcluir;
        protected global::DevExpress.Web.ASPxButton BtnPesquisar;
        protected global::DevExpress.Web.ASPxButton BtnSair;
        protected global::System.Web.UI.UpdatePanel UpdatePanel1;
        protected global::System.Web.UI.WebControls.Label Label1;
        protected global::System.Web.UI.WebControls.TextBox txtCodigo;
        protected global::System.Web.UI.WebControls.Label Label2;
        protected global::System.Web.UI.WebControls.TextBox txtcodEmp;
        protected global::DevExpress.Web.ASPxComboBox cmbEmp;
        protected global::System.Web.UI.WebControls.Label Label3;
        protected global::System.Web.UI.WebControls.TextBox txtInscr;
        protected global::System.Web.UI.WebControls.Label Label4;
        protected global::System.Web.UI.WebControls.TextBox txtNome;
        protected global::System.Web.UI.WebControls.RegularExpressionValidator ValNome;
        protected global::System.Web.UI.WebControls.Label Label5;
        protected global::System.Web.UI.WebControls.TextBox txtEnd;
        protected global::System.Web.UI.WebControls.Label Label6;
        protected global::System.Web.UI.WebControls.DropDownList cmbUf;
        protected global::System.Web.UI.WebControls.RegularExpressionValidator ValUF;
        protected global::System.Web.UI.WebControls.Label Label7;
        protected global::System.Web.UI.WebControls.DropDownList cmbCidade;
        protected global::System.Web.UI.WebControls.RegularExpressionValidator ValCidade;
        protected global::System.Web.UI.WebControls.Label Label15;
        protected global::System.Web.UI.WebControls.TextBox txtBairro;
        protected global::System.Web.UI.WebControls.Label Label8;
        protected global::System.Web.UI.WebControls.TextBox txtCpf;
        protected global::System.Web.UI.WebControls.Label Label14;
        protected global::System.Web.UI.WebControls.TextBox txtDataNasc;
        protected global::System.Web.UI.WebControls.Label Label9;
        protected global::System.Web.UI.WebControls.TextBox txtTelefone;
        protected global::System.Web.UI.WebControls.Label Label10;
        protected global::System.Web.UI.WebControls.DropDownList CmbStatus;
        protected global::System.Web.UI.WebControls.RegularExpressionValidator ValSatus;
        protected global::System.Web.UI.WebControls.TextBox txtObs;
        protected global::DevExpress.Web.ASPxRoundPanel ASPxRoundPanel1;
        protected global::System.Web.UI.WebControls.Label Label11;
        protected global::System.Web.UI.WebControls.TextBox txtLimite;
        protected global::System.Web.UI.WebControls.Label Label12;
        protected global::System.Web.UI.WebControls.TextBox txtCompras;
        protected global::System.Web.UI.WebControls.LinkButton CmdVizual;
        protected global::System.Web.UI.WebControls.Label Label13;
        protected global::System.Web.UI.WebControls.TextBox txtSaldo;
        protected global::System.Web.UI.Timer Timer1;
    }
}
