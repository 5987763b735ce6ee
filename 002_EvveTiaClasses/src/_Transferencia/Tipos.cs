/*
 * Maps the batch rows of controlled products in a transfer between stores to
 * DETNEW..TransfProdutoControlado using the DalviZa.Db attributes and DbHelper. The read and the
 * delete both go through Comando, which adds one filter on the transfer's code and its two store
 * codes, so each acts on every product and batch of that transfer together.
 * AlterarEstoqueControlado changes stock for a single batch according to the transfer step.
 */
using System.Collections.Generic;
using DalviZa.Db;
using EvveTia.Classes.Produtos;

namespace EvveTia.Classes._Transferencia
{
    public enum eTipoTransf { NORMAL }

    public enum eStatusTransfProduto { INICIADA, DESPACHADA, RECEBIDA, DEVOLVIDA }

    /// <summary>A batch (lote) of a controlled product in a transfer (DETNEW..TransfProdutoControlado).</summary>
    [DataBase(NOME = "DETNEW..")]
    public class TransfProdutoControlado
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodTransf { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodLojaOrigem { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodLojaDestino { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        /// <summary>
        /// Part of the five-column key; it defaults to an empty string, so a newly built row never
        /// has a null Lote.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public string Lote { get; set; } = string.Empty;
        public int Qtde { get; set; }

        /// <summary>
        /// The leading space lets it follow the table name directly; it filters on the three
        /// transfer keys only, never on CodProduto or Lote.
        /// </summary>
        private const string Filtro = " WHERE CodTransf = @CodTransf AND CodLojaOrigem = @CodLojaOrigem AND CodLojaDestino = @CodLojaDestino";

        private static System.Data.IDbCommand Comando(string sql, Transf transf)
        {
            // The three values travel as parameters and are not spliced into the SQL text.
            var cmd = DbHelper.CriarComando(sql + Filtro);
            cmd.AddParametros("@CodTransf", transf.CodTransf);
            cmd.AddParametros("@CodLojaOrigem", transf.CodLojaOrigem);
            cmd.AddParametros("@CodLojaDestino", transf.CodLojaDestino);
            return cmd;
        }

        /// <summary>Every batch of every product of the transfer.</summary>
        public static List<TransfProdutoControlado> GetTransfProdutos(Transf transf)
        {
            return new DbHelper().GetListaObjetos<TransfProdutoControlado>(
                Comando("SELECT CodTransf, CodLojaOrigem, CodLojaDestino, CodProduto, Lote, Qtde FROM DETNEW..TransfProdutoControlado", transf));
        }

        public static void DeletarLotesTransf(Transf transf)
        {
            new DbHelper().ExecuteNonQuery(Comando("DELETE FROM DETNEW..TransfProdutoControlado", transf));
        }

        /// <summary>
        /// Moves the batch's stock: type 1 (received) adds it at the destination store, 2 (dispatched)
        /// takes it from the origin store and 3 (returned) gives it back to the origin store.
        /// </summary>
        public static void AlterarEstoqueControlado(TransfProdutoControlado lote, int tipo)
        {
            // Any tipo other than 1 or 2, such as 0 or 4, falls into the last branch and adds the
            // quantity at the origin store.
            if (tipo == 1)
                ProdEstoque.AlterarEstoque(lote.CodLojaDestino, lote.CodProduto, lote.Qtde, eTipoAlteracaoEstoque.ADICAO, lote.Lote);
            else if (tipo == 2)
                ProdEstoque.AlterarEstoque(lote.CodLojaOrigem, lote.CodProduto, lote.Qtde, eTipoAlteracaoEstoque.SUBTRACAO, lote.Lote);
            else
                ProdEstoque.AlterarEstoque(lote.CodLojaOrigem, lote.CodProduto, lote.Qtde, eTipoAlteracaoEstoque.ADICAO, lote.Lote);
        }
    }
}
