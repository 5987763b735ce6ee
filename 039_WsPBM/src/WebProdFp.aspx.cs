/*
 * Edits a product's unit, package quantity and price. Typing a product code looks the product up
 * and keeps it in Session["ProdFp"] across postbacks. Saving or deleting reads that object back,
 * and Limpar then clears both the session entry and the fields, so a lookup must come before every
 * save or delete.
 */
using PBM;
using System;
using WsPBM.Gerenciadores;

namespace WsPBM
{
    public partial class WebProdFp : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
        }
        protected void txtCpf_TextChanged(object sender, EventArgs e)
        {
            _Produtos Prod = new _Produtos();

            Session["ProdFp"] = Prod.BuscaProduto(txtCodProd.Text);
            // Assumes BuscaProduto found a product; a null result throws here when Descricao is
            // read.
            this.lblDescricao.Text = ((ProdAutorizacao)Session["ProdFp"]).Descricao ;
            txtUn.Text = ((ProdAutorizacao)Session["ProdFp"]).UN;
            txtQtdA.Text = ((ProdAutorizacao)Session["ProdFp"]).QuantEmb.ToString();
            txtPreco.Text = ((ProdAutorizacao)Session["ProdFp"]).PrecoFP.ToString("F");
        }


        protected void TolGravar_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            ProdAutorizacao prod = (ProdAutorizacao)Session["ProdFp"];
            if (prod == null)
                return;
            prod.UN = txtUn.Text;
            // Both conversions throw on text they cannot parse, and Convert.ToDecimal uses the
            // current culture's decimal separator.
            prod.QuantEmb = Convert.ToInt32( txtQtdA.Text);
            prod.PrecoFP = Convert.ToDecimal( txtPreco.Text );

            _Produtos Prod = new _Produtos();
            Prod.GravaProdFp(prod);
            Limpar();
        }

        private void Limpar()
        {
            // Clearing the session makes a later Gravar or Excluir click return without effect
            // until another lookup.
            Session["ProdFp"] = null;
            txtCodProd.Text = "";
            lblDescricao.Text =  ""; 
            txtPreco.Text = ""; 
            txtQtdA.Text  = ""; 
            txtUn.Text = "";            
        }

        protected void TolExcluir_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            ProdAutorizacao prod = (ProdAutorizacao)Session["ProdFp"];
            if (prod == null)
                return;

            _Produtos Prod = new _Produtos();
            Prod.DeletaProdFp(prod);
            Limpar();
        }

        protected void tolSair_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {

        }
    }
}
