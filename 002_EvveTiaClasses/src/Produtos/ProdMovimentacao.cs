/*
 * Records stock movements of a product per company in DETNEW..ProdMovimentacao and reads them
 * back. The readers build parameterised commands through DbHelper and map the columns onto this
 * class with GetListaObjetos. Writes hand a whole instance to ExecuteNonQueryObjeto, whose Coluna
 * attributes mark Oid, CodEmpresa and CodProduto as the key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdMovimentacao
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public string Oid { get; set; } = System.Guid.NewGuid().ToString();
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        public string Descricao { get; set; } = string.Empty;
        public TipoMovimentacao TipoMovimentacao { get; set; }
        public int Qtde { get; set; }
        public DateTime Data { get; set; }
        public string Usuario { get; set; } = string.Empty;
        public int EstoqueData { get; set; }

        public static List<ProdMovimentacao> GetProdMovimentacoes(int codEmpresa)
        {
            var cmd = DbHelper.CriarComando("select * from DETNEW..ProdMovimentacao where CodEmpresa = @CodEmpresa");
            cmd.AddParametros("@CodEmpresa", codEmpresa);
            return new DbHelper().GetListaObjetos<ProdMovimentacao>(cmd);
        }
        public static List<ProdMovimentacao> GetProdMovimentacoes(int codEmpresa,long codProduto)
        {
            var cmd = DbHelper.CriarComando("select * from DETNEW..ProdMovimentacao where CodEmpresa = @CodEmpresa and CodProduto = @CodProduto");
            cmd.AddParametros("@CodEmpresa", codEmpresa).AddParametros("@CodProduto", codProduto);
            return new DbHelper().GetListaObjetos<ProdMovimentacao>(cmd);
        }
        /// <summary>
        /// BETWEEN includes both ends. A dtFinal set to midnight of a day still leaves out
        /// movements later that day, such as one at 10:00.
        /// </summary>
        public static List<ProdMovimentacao> GetProdMovimentacoes(int codEmpresa, long codProduto,System.DateTime dtInicial,System.DateTime dtFinal)
        {
            var cmd = DbHelper.CriarComando("select * from DETNEW..ProdMovimentacao where CodEmpresa = @CodEmpresa and CodProduto = @CodProduto and Data between @DataInicial and @DataFinal");
            cmd.AddParametros("@CodEmpresa", codEmpresa).AddParametros("@CodProduto", codProduto).AddParametros("@DataInicial",dtInicial).AddParametros("@DataFinal", dtFinal);
            return new DbHelper().GetListaObjetos<ProdMovimentacao>(cmd);
        }
        public static List<ProdMovimentacao> GetProdMovimentacoes(int codEmpresa, System.DateTime dtInicial, System.DateTime dtFinal)
        {
            var cmd = DbHelper.CriarComando("select * from DETNEW..ProdMovimentacao where CodEmpresa = @CodEmpresa and Data between @DataInicial and @DataFinal");
            cmd.AddParametros("@CodEmpresa", codEmpresa).AddParametros("@DataInicial", dtInicial).AddParametros("@DataFinal", dtFinal);
            return new DbHelper().GetListaObjetos<ProdMovimentacao>(cmd);
        }

        /// <summary>
        /// Stores the absolute quantity, so -5 and 5 are both saved as 5 and the direction lives
        /// only in TipoMovimentacao. int.MinValue makes Math.Abs throw. estoque is kept as
        /// EstoqueData, and Data takes the local clock time.
        /// </summary>
        public static void InserirMovimentacao(int codEmpresa,long codProduto, string descricao, TipoMovimentacao movimentacao,int qtde,int estoque, string usuario)
        {
            var p = new ProdMovimentacao() { CodEmpresa = codEmpresa, CodProduto = codProduto, Descricao = descricao, Data = DateTime.Now, Qtde = Math.Abs(qtde), TipoMovimentacao = movimentacao, Usuario = usuario, EstoqueData = estoque };
            new DbHelper().ExecuteNonQueryObjeto(p);
        }
        /// <summary>
        /// Builds an instance holding only the three key values, with the given oid replacing the
        /// generated one, and requests a delete.
        /// </summary>
        public static void DeletarMovimentacao(string oid, int codEmpresa, long codProduto)
        {
            var p = new ProdMovimentacao() { Oid = oid, CodEmpresa = codEmpresa, CodProduto = codProduto };
            new DbHelper().ExecuteNonQueryObjeto(p, eTipoPersistencia.Delete);
        }
    }
}
