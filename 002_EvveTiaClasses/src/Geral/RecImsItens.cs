/*
 * Holds the items of prescription entries and loads them for display. ListaItensIms reads them
 * from one of two sources depending on the TipoLanc that RecImsCab.ListaReceitas assigned: 2 for
 * RecImsItens rows and any other value for the older SNGPC..Movimentacoes records. Both queries
 * alias their columns to the property names so ListT can map them.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "SNGPC..")]
    public class RecImsItens : Gerenciador
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int SeqItem { get; set; }
        public long CodProduto { get; set; }
        public float Quantidade { get; set; }
        public float ValorUnitario { get; set; }
        public float TotalItem { get; set; }
        public string TipoProd { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        public static List<RecImsItens> ListaItensIms(int codEmpresa, long numLanc, int tipoLanc)
        {
            StringBuilder sbSql;
            if (tipoLanc == 2) //Lancamento Excecao, Novo Sistema
            {
                sbSql = new StringBuilder();
                // DescricaoProduto is not a RecImsItens column; it comes from the join with
                // Produto.
                sbSql.Append("Select RI.SeqItem, ");
                sbSql.Append("RI.CodProduto,CP.DescricaoProduto, ");
                sbSql.Append("RI.Quantidade,RI.ValorUnitario,RI.TotalItem,RI.TipoProd ");
                sbSql.Append("From SNGPC..RecImsItens RI ");
                sbSql.Append("Inner Join SoldarenNew..Produto CP ");
                sbSql.Append("On RI.CodProduto = CP.CodProduto ");
                sbSql.Append("Where RI.CodEmpresa = @codEmpresa ");
                sbSql.Append("And RI.NumLanc = @numLanc ");
            }
            else //Lancamento Venda, Sistema Antigo
            {
                sbSql = new StringBuilder();
                sbSql.Append("Select ");
                // The older movements have no item sequence, so SeqItem is generated with
                // ROW_NUMBER, starting at 1.
                sbSql.Append("ROW_NUMBER() OVER (ORDER BY RI.NumDocumento_Mov) SeqItem, ");
                sbSql.Append("RI.CodProd_Mov CodProduto,CP.DescricaoProduto, ");
                sbSql.Append("RI.Quantidade_Mov Quantidade,");
                sbSql.Append("PR.PrecoVenda ValorUnitario, ");
                // There is no stored price in this source, so the current store price from
                // ProdPreco is used. For example, 2 units at 12.50 give a TotalItem of 25.00.
                // TipoProd is fixed at 'M'.
                sbSql.Append("(PR.PrecoVenda * RI.Quantidade_Mov)TotalItem,'M' as TipoProd ");
                sbSql.Append("From SNGPC..Receitas RC ");
                sbSql.Append("Inner Join SNGPC..Movimentacoes RI ");
                sbSql.Append("On RC.Id_Rec = RI.NumDocumento_Mov ");
                sbSql.Append("And RC.Loja_Rec = RI.Loja_Mov ");
                // Only movements with Tipo_Mov 2 are read.
                sbSql.Append("And RI.Tipo_Mov = 2 ");
                // Inner joins drop movements whose product has no price row for that store or no
                // Produto row.
                sbSql.Append("Inner Join SoldarenNew..ProdPreco PR ");
                sbSql.Append("On RI.Loja_Mov = PR.CodEmpresa ");
                sbSql.Append("And RI.CodProd_Mov = PR.CodProduto ");
                sbSql.Append("Inner Join SoldarenNew..Produto CP ");
                sbSql.Append("On RI.CodProd_Mov = CP.CodProduto ");
                sbSql.Append("Where RC.Loja_Rec = @codEmpresa ");
                sbSql.Append("And RC.ID_Rec = @numLanc ");
            }
            // Both branches use the same parameter names, so one binding serves either query;
            // numLanc is matched against ID_Rec for the older source.
            IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@numLanc", numLanc));
            return ListT<RecImsItens>(cmd);
        }
    }
}
