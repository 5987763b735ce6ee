/*
 * Builds a tree of open purchase authorizations and their products, either for one member or for
 * every member of a company. The member code comes from Comunicacao.CodigoConveniado; when that is
 * zero, the company code is used instead. Each level is read with a data reader nested inside the
 * loop of the level above. Every inner reader is closed before the outer reader advances. The
 * autorizacao field holds the last authorization added, so consecutive rows with that code become
 * a single node.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

namespace WebConvenio.Loja {
    public partial class WebComprasDetalhes : System.Web.UI.Page
    {
        /// <summary>
        /// Holds a member code or a company code, depending on the branch Page_Load takes.
        /// </summary>
        private int CodigoConve;
        private System.Data.IDataReader ole;
        private System.Data.IDataReader ole2;
        /// <summary>
        /// Starts at zero and, as a field, keeps its value across every loop of the request.
        /// </summary>
        private Int64 autorizacao;
        /// <summary>
        /// Counter that gives company-tree member nodes the values 1, 2, 3 in read order.
        /// </summary>
        private int i;
        private System.Data.IDataReader ole3;
        
        protected void Page_Load(object sender, EventArgs e)
        {
            // The tree is built only on the first request, never on postbacks.
            if (IsPostBack) return;
            Classes.Comunicacao Form = Classes.HttpContextHelper.Comunicacao;
            CodigoConve = Form.CodigoConveniado;
            if (CodigoConve == 0)
            {
                CodigoConve = Form.CodigoEmpresa;
                CarregarTreeEmpresa();
            }
            else
            {
                CarregarTreeCliente();
            }
        }

        private void CarregarTreeCliente()
        {
            // The member's agreement code is looked up first, because the authorization query
            // takes both codes.
            int codConvenio = EvveTia.Classes.Convenio.ComprasConvenio.BuscaCodigoConvenioDoConveniado(CodigoConve);
            ole = WebConvenio.Classes.HttpContextHelper.DAL.ComprasConvenio.BuscaAutorizacoesAbertasPorConveniadoAntesDoFechamento(CodigoConve, codConvenio);
            while (ole.Read())
            {
                // Only consecutive duplicates are folded: rows with authorizations 10, 10, 11 give
                // two nodes, 10 and 11.
                if (autorizacao == Convert.ToInt64(ole.GetValue(0)))
                {
                }
                else
                {
                    this.autorizacao = Convert.ToInt64(ole.GetValue(0));
                    // The node text joins columns 1 to 3, and the authorization number becomes the
                    // node value.
                    TreeNode NewNode1 = new TreeNode(Convert.ToString(ole.GetValue(1)) + "  " + Convert.ToString(ole.GetValue(2)) + "   " + Convert.ToString(ole.GetValue(3)), this.autorizacao.ToString());
                    ole2 = WebConvenio.Classes.HttpContextHelper.DAL.ComprasConvenio.BuscaProdutosPorAutorizacao(CodigoConve, this.autorizacao);
                    while (ole2.Read())
                    {
                        // Each product line joins the first four columns of the product row.
                        TreeNode NewNode2 = new TreeNode(Convert.ToString(ole2.GetValue(0)) + "  " + Convert.ToString(ole2.GetValue(1)) + "  " + Convert.ToString(ole2.GetValue(2)) + "  " + Convert.ToString(ole2.GetValue(3)));
                        NewNode1.ChildNodes.Add(NewNode2);
                    }
                    ole2.Close();
                    this.treeView1.Nodes.Add(NewNode1);
                }
            }
            ole.Close();
        }

        private void CarregarTreeEmpresa()
        {
            // The company code goes into the SQL text as a quoted literal, and rows come back
            // sorted by name.
            ole3 = EvveTia.Classes.AcessoDados.DAL.GetDataReader(EvveTia.Classes.AcessoDados.CommandSql.Select("Select Pessoa.CodPessoa,Nome,Compras from Conveniados inner join Pessoa on Pessoa.CodPessoa = Conveniados.CodPessoa where CodConvenio='" + CodigoConve.ToString() + "' order by nome"));
            while (ole3.Read())
            {
                i++;
                // The text shows member code, name and purchases, and the node value is the
                // running count.
                TreeNode NewNode1 = new TreeNode(Convert.ToString(ole3.GetValue(0)) + "  " + Convert.ToString(ole3.GetValue(1))  + "  " + Convert.ToString(ole3.GetValue(2)), Convert.ToString(i));
                // Called with the member code of the row and the company code as the agreement.
                ole = WebConvenio.Classes.HttpContextHelper.DAL.ComprasConvenio.BuscaAutorizacoesAbertasPorConveniadoAntesDoFechamento(Convert.ToInt32(ole3.GetValue(0)), CodigoConve);
                while (ole.Read())
                {
                    if (autorizacao == Convert.ToInt64(ole.GetValue(0)))
                    {
                    }
                    else
                    {
                        this.autorizacao = Convert.ToInt64(ole.GetValue(0));
                        TreeNode NewNode2 = new TreeNode(Convert.ToString(ole.GetValue(1)) + "  " + Convert.ToString(ole.GetValue(2)) + "   " + Convert.ToString(ole.GetValue(3)), this.autorizacao.ToString());
                        NewNode1.ChildNodes.Add(NewNode2);
                        // Products are looked up with this row's member code, because CodigoConve
                        // holds the company code here.
                        ole2 = WebConvenio.Classes.HttpContextHelper.DAL.ComprasConvenio.BuscaProdutosPorAutorizacao(Convert.ToInt32(ole3.GetValue(0)), this.autorizacao);
                        while (ole2.Read())
                        {
                            TreeNode NewNode3 = new TreeNode(Convert.ToString(ole2.GetValue(0)) + "  " + Convert.ToString(ole2.GetValue(1)) + "  " + Convert.ToString(ole2.GetValue(2)) + "  " + Convert.ToString(ole2.GetValue(3)));
                            NewNode2.ChildNodes.Add(NewNode3);


                        }
                        ole2.Close();
                    }
                }
                ole.Close();
                this.treeView1.Nodes.Add(NewNode1);
            }
            ole3.Close();
        }
    }
}
