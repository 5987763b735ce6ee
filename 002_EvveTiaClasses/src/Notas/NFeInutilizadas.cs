/*
 * Stores ranges of invoice numbers voided under a protocol. Each range is keyed by store,
 * protocol, first number and last number. BuscaInutilizadas loads every row, and QueryInutilizacao
 * filters that full list in memory. InserirInutilizadas persists one record through DbHelper as an
 * INSERT with Loja replication. Validar checks a candidate range against issued outgoing notes and
 * stored voided ranges, and returns message text.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Validacoes;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvveTia.Classes.Notas
{
    [DataBase(NOME = "DETNEW..")]
    public class NFeInutilizadas
    {
        /// <summary>
        /// All four Coluna-flagged properties form the primary key, so the same protocol can hold
        /// several ranges.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodLoja { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string NumProtocolo { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int NumInicial { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int NumFinal { get; set; }

        public string Ano { get; set; }
        public int Serie { get; set; }
        public string ModeloNf { get; set; }
        public string Motivo { get; set; }
        /// <summary>
        /// The property name matches the DaraHoraInutilizacao column selected below.
        /// </summary>
        public DateTime DaraHoraInutilizacao { get; set; }
        public string Usuario { get; set; }

        public static List<NFeInutilizadas> BuscaInutilizadas()
        {
            // The database here is soldarenNEW, while the class attribute and Validar use DETNEW.
            const string strSql = @"SELECT [NumProtocolo]
                          ,[CodLoja]
                          ,[NumInicial]
                          ,[NumFinal]
                          ,[Ano]
                          ,[Serie]
                          ,[ModeloNf]
                          ,[Usuario]
                          ,[Motivo]
                          ,[DaraHoraInutilizacao]
                            FROM soldarenNEW..[NFeInutilizadas]";

            var cmm = DAL.ObjectCommand(strSql);
            return Gerenciador.ListT<NFeInutilizadas>(cmm);
        }

        public static void InserirInutilizadas(NFeInutilizadas nfeInutilizada)
        {
            var cmm = new DalviZa.Db.DbHelper();
            cmm.ExecuteNonQueryObjeto(nfeInutilizada, eTipoPersistencia.INSERT, eTipoReplicacao.Loja);
        }

        /// <summary>
        /// The expression runs over the in-memory list from BuscaInutilizadas, so every call reads
        /// the whole table, whatever the filter.
        /// </summary>
        public static List<NFeInutilizadas> QueryInutilizacao(System.Linq.Expressions.Expression<Func<NFeInutilizadas, bool>> expression)
        {
            return BuscaInutilizadas().AsQueryable().Where(expression).ToList();
        }

        /// <summary>
        /// Both counts format the numbers straight into SQL. The first counts outgoing notes
        /// numbered inside the range, inclusive. The second is an overlap test: a stored 100–200
        /// against a new 150–250 gives 100 &lt;= 250 and 200 &gt;= 150, a match. A new 201–250
        /// fails 200 &gt;= 201, no match. Both checks append the same message, so a range that
        /// fails both gets it twice.
        /// </summary>
        public static string Validar(NFeInutilizadas nfe)
        {
            string retorno = "";
            int quantNfsNo_Intervalo = DAL.ExecuteScalar(CommandSql.Select(string.Format("SELECT COUNT(*) FROM DETNEW..NfSaidaCab WHERE NumNF BETWEEN {0} AND {1} AND CodEmpresa = {2}", nfe.NumInicial, nfe.NumFinal, nfe.CodLoja))).ToInt32();
            int quantNfsNao_Inutilizadas = DAL.ExecuteScalar(CommandSql.Select(string.Format("SELECT COUNT(*) FROM DETNEW..NFeInutilizadas WHERE NumInicial <= {1} AND NumFinal >= {0} AND CodLoja = {2}", nfe.NumInicial, nfe.NumFinal, nfe.CodLoja))).ToInt32();

            if (quantNfsNo_Intervalo > 0)
                retorno += "Existem notas fiscais de saida com esta numeração, não pode ser inutilizada.";

            if (quantNfsNao_Inutilizadas > 0)
                retorno += "Existem notas fiscais de saida com esta numeração, não pode ser inutilizada.";

            // An empty string means neither check found a conflict.
            return retorno;
        }
    }
}
