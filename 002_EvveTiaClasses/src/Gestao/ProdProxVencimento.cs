/*
 * Reads and writes stock entries with an expiry date for each company in the DETNEW.. database,
 * with each row keyed by company and a per-company Id. Gravar persists the whole object through
 * DbHelper, while Deletar and AlterarQuant send SQL built by joining the object's values into the
 * text. Buscar and the existence check inner-join Produto on CodProduto, so a row whose product is
 * missing from Produto is neither returned nor counted.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Gestao
{
    /// <summary>
    /// Only CodEmpresa and Id are marked as key, and NAO_MAPEADA columns are left out of object
    /// writes; DescricaoProduto, CodBarra and QuantAtualOrg are filled by the select in Buscar.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdProxVencimento
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Id { get; set; }
        public long CodProduto { get; set; }
        public int Quantidade { get; set; }
        public int QuantAtual { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string CodBarra { get; set; }
        public DateTime DataVencimento { get; set; }
        public DateTime DataLancamento { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public int QuantAtualOrg { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public bool IsSelected { get; set; }

        /// <summary>
        /// A row with Id zero or below gets the company's highest Id plus one, so Ids 1, 2 and 7
        /// give 8 and a company with no rows gives 1, and is then inserted. An existing row is
        /// replaced by deleting it and inserting it again.
        /// </summary>
        public static void Gravar(ref ProdProxVencimento Sol)
        {
            DbHelper Gerenciador = new DbHelper();
            if (Sol.Id <= 0)
            {
                Sol.Id = Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT COALESCE( MAX(Id),0)+1 FROM DETNEW..ProdProxVencimento Where CodEmpresa = " + Sol.CodEmpresa.ToString()), false));
                Gerenciador.ExecuteNonQueryObjeto(Sol, eTipoPersistencia.INSERIR);
            }
            else
            {
                Gerenciador.ExecuteNonQueryObjeto(Sol, eTipoPersistencia.EXCLUIR);
                Gerenciador.ExecuteNonQueryObjeto(Sol, eTipoPersistencia.INSERIR);
            }
        }

        /// <summary>
        /// Also matches on CodProduto, so nothing is removed if the stored product differs from the
        /// object's.
        /// </summary>
        public static void Deletar(ProdProxVencimento Sol)
        {

            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("DELETE FROM DETNEW..ProdProxVencimento Where CodEmpresa =" + Sol.CodEmpresa.ToString() + " AND Id =" + Sol.Id.ToString() + " AND CodProduto =" + Sol.CodProduto.ToString()));
        }

        /// <summary>
        /// Writes only QuantAtual; Quantidade and both dates stay as stored.
        /// </summary>
        public static void AlterarQuant(ProdProxVencimento Sol)
        {

            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("UPDATE DETNEW..ProdProxVencimento Set QuantAtual = " + Sol.QuantAtual.ToString() + " Where CodEmpresa =" + Sol.CodEmpresa.ToString() + " AND Id =" + Sol.Id.ToString() + " AND CodProduto =" + Sol.CodProduto.ToString()));
        }

        /// <summary>
        /// Unless Mostrarzero is true, only entries with QuantAtual above zero come back.
        /// QuantAtual is also selected as QuantAtualOrg, so the loaded amount is still there after
        /// QuantAtual is changed in memory.
        /// </summary>
        public static List<ProdProxVencimento> Buscar(int CodEmpresa, bool Mostrarzero = false)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(
                " SELECT " +
                "  CodEmpresa,Id,ProdProxVencimento.CodProduto,DescricaoProduto, CodBarra, Quantidade,QuantAtual,DataVencimento,QuantAtual as QuantAtualOrg, DataLancamento" +
                " FROM" +
                "  DETNEW..ProdProxVencimento" +
                "   INNER JOIN" +
                "    Produto" +
                "    ON" +
                "      Produto.CodProduto = ProdProxVencimento.CodProduto " +
                " WHERE" +
                "  CodEmpresa =" + CodEmpresa.ToString() + (Mostrarzero ? " " : " AND QuantAtual >0 ")
                );
            return new DbHelper().GetListaObjetos<ProdProxVencimento>(DbHelper.CriarComando(sb.ToString()));
        }

        /// <summary>
        /// Counts the company's entries for the product and returns true when there is at least
        /// one.
        /// </summary>
        public static bool VerificarSeTemDadosDeProxVencimento(int codEmpresa, long codProduto)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(
                " SELECT " +
                "  COUNT(ProdProxVencimento.CodProduto) " +
                " FROM" +
                "  DETNEW..ProdProxVencimento" +
                "   INNER JOIN" +
                "    Produto" +
                "    ON" +
                "      Produto.CodProduto = ProdProxVencimento.CodProduto " +
                " WHERE" +
                "  CodEmpresa =" + codEmpresa.ToString() + " AND Produto.CodProduto = " + codProduto.ToString()
                );
            return ((int)new DbHelper().ExecuteScalar(DbHelper.CriarComando(sb.ToString()), false)) > 0;
        }
    }
}
