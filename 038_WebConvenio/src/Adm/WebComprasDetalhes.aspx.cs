/*
 * Read-only page that shows a tree of open purchases. Page_Load reads the Comunicacao object. When
 * a member code is set, the tree lists that member's authorizations with their products. When the
 * member code is zero, the company code is used instead and the tree lists each member of that
 * company, then their authorizations and products. Both builders walk nested data readers and
 * close each inner reader before the outer one advances.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Convenio;
using WebConvenio.Classes;

namespace WebConvenio.Adm
{
    public partial class WebComprasDetalhes : System.Web.UI.Page
    {
        /// <summary>
        /// Holds the member code or, in company mode, the company code; it is set once in
        /// Page_Load.
        /// </summary>
        int CodigoConve;

        IDataReader ole;
        IDataReader ole2;        
        /// <summary>
        /// Last authorization added to the tree. A row repeating that number right after it is
        /// skipped, so consecutive rows for one authorization yield one node.
        /// </summary>
        long autorizacao;
        /// <summary>
        /// Running count used as the value of each member node in the company tree: 1, 2, 3 and so
        /// on.
        /// </summary>
        int i;        
        IDataReader ole3;

        protected void Page_Load(object sender, EventArgs e)
        {
            // The tree is kept in view state, so it is built only on the first request.
            if (IsPostBack) return;

            Comunicacao obj = HttpContextHelper.Comunicacao;
            
            CodigoConve = obj.CodigoConveniado;

            if (CodigoConve == 0)
            {
                CodigoConve = obj.CodigoEmpresa;
                CarregarTreeEmpresa();

            }
            else
            {
                CarregarTreeCliente();
            }
        }


        private void CarregarTreeCliente()
        {
            TreeNode node;
            TreeNode node2;

            // The member's convenio code scopes the open-authorization query.
            int codConvenio = ComprasConvenio.BuscaCodigoConvenioDoConveniado(CodigoConve);

            ole = HttpContextHelper.DAL.ComprasConvenio.BuscaAutorizacoesAbertasPorConveniadoAntesDoFechamento(CodigoConve, codConvenio);

            while (ole.Read())
            {
                // Rows 5, 5, 7 give nodes for 5 and 7, because only a change of number creates a
                // node.
                if (autorizacao == Convert.ToInt64(ole.GetValue(0))) { }
                else
                {
                    autorizacao = Convert.ToInt64(ole.GetValue(0));
                    // Columns 1 to 3 form the node text, and the authorization number is the node
                    // value.
                    node = new TreeNode(Convert.ToString(ole.GetValue(1)) + "  " + Convert.ToString(ole.GetValue(2)) + "   " + Convert.ToString(ole.GetValue(3)), autorizacao.ToString());

                    ole2 = HttpContextHelper.DAL.ComprasConvenio.BuscaProdutosPorAutorizacao(CodigoConve, autorizacao);

                    while (ole2.Read())
                    {
                        node2 = new TreeNode(Convert.ToString(ole2.GetValue(0)) + "  " + Convert.ToString(ole2.GetValue(1)) + "  " + Convert.ToString(ole2.GetValue(2)) + "  " + Convert.ToString(ole2.GetValue(3)));
                        node.ChildNodes.Add(node2);
                    }
                    // Each product reader is closed before the next authorization opens another.
                    ole2.Close();

                    treeView1.Nodes.Add(node);

                }

            }
            ole.Close();
        }


        private void CarregarTreeEmpresa()
        {
            // Lists the company's members ordered by name, with their code, name and Compras
            // column.
            ole3 = EvveTia.Classes.AcessoDados.DAL.GetDataReader(CommandSql.Select("Select Pessoa.CodPessoa,Nome,Compras from Conveniados inner join Pessoa on Pessoa.CodPessoa = Conveniados.CodPessoa where CodConvenio='" + CodigoConve.ToString() + "' order by nome"));

            while (ole3.Read())
            {
                i++;
                string cod = Convert.ToString(ole3.GetValue(0));
                TreeNode node = new TreeNode(Convert.ToString(ole3.GetValue(0)) + "  " + Convert.ToString(ole3.GetValue(1)) + "  " + Convert.ToString(ole3.GetValue(2)), Convert.ToString(i));
                TreeNode node2, node3;
                // The member code and the company code select that member's open authorizations,
                // as in CarregarTreeCliente.
                ole = HttpContextHelper.DAL.ComprasConvenio.BuscaAutorizacoesAbertasPorConveniadoAntesDoFechamento(Convert.ToInt32(cod), CodigoConve);                
                
                while (ole.Read())
                {
                    if (autorizacao == Convert.ToInt64(ole.GetValue(0))) { }
                    else
                    {
                        autorizacao = Convert.ToInt64(ole.GetValue(0));
                        node2 = new TreeNode(Convert.ToString(ole.GetValue(1)) + "  " + Convert.ToString(ole.GetValue(2)) + "   " + Convert.ToString(ole.GetValue(3)), autorizacao.ToString());
                        node.ChildNodes.Add(node2);
                        ole2 = HttpContextHelper.DAL.ComprasConvenio.BuscaProdutosPorAutorizacao(Convert.ToInt32(cod), autorizacao);

                        while (ole2.Read())
                        {
                            node3 = new TreeNode(Convert.ToString(ole2.GetValue(0)) + "  " + Convert.ToString(ole2.GetValue(1)) + "  " + Convert.ToString(ole2.GetValue(2)) + "  " + Convert.ToString(ole2.GetValue(3)));
                            node2.ChildNodes.Add(node3);
                        }
                        ole2.Close();
                    }
                }
                ole.Close();
                // A member node is added even when the member has no open authorizations.
                treeView1.Nodes.Add(node);
            }
            ole3.Close();
        }


    }
}
