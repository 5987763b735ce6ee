/*
 * Reads and writes temporary purchase-unblock records in the Historico database's
 * ConveniadoDesbloqueioTemp table. The lookup builds a SELECT filtered by status, customer, store
 * and pre-sale number, then maps the first returned row into a new object. Insert and update pass
 * a whole object to DbHelper, differing only in the persistence type, and both quietly ignore a
 * null argument.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Data;

namespace EvveTia.Classes.Convenio
{
    [DataBase(NOME = "Historico..")]
    public class ConveniadoDesbloqueioTemp
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public Guid IdDesbloqTemp { get; set; }
        public int IdLoja { get; set; }
        public string Autorizacao { get; set; }
        public int IdVendedor { get; set; }
        public int IdCliente { get; set; }
        public decimal ValorCompra { get; set; }
        public int QtdeItens { get; set; }
        public DateTime DataHoraDesbloq { get; set; }
        public string ResponsavelDesbloq { get; set; }
        public string StatusDesbloq { get; set; }
        public long NumPrevenda { get; set; }

        /// <summary>
        /// Returns null when no row matches. The query has no ORDER BY, so if several rows match,
        /// whichever row comes first is used.
        /// </summary>
        public static ConveniadoDesbloqueioTemp DesbloqueioTempCompra(int idloja, int idpessoa, long numPreVenda, string status = "A", bool exclusao = false)
        {
            // Doubling single quotes turns O'K into O''K, which keeps the value inside its SQL
            // literal. A null status stays null and interpolates as empty, giving StatusDesbloq =
            // ''.
            var statusSeguro = status?.Replace("'", "''");
            var rows = AcessoDados.DAL.GetDataTable(AcessoDados.CommandSql.Select($"SELECT [IdDesbloqTemp],[IdLoja],NumPrevenda,[Autorizacao],[IdVendedor],[IdCliente],[ValorCompra],[QtdeItens],[DataHoraDesbloq],[ResponsavelDesbloq],StatusDesbloq FROM [Historico]..[ConveniadoDesbloqueioTemp] where StatusDesbloq = '{statusSeguro}' and IdCliente = {idpessoa} and IdLoja = {idloja} and NumPrevenda = {numPreVenda};"));

            if (rows.Rows.Count == 0) return null;

            // The Convert calls throw on a DBNull column, while ToString on DBNull yields an empty
            // string. The Guid is parsed from the column's text.
            var desloqTemp = new ConveniadoDesbloqueioTemp
            {
                Autorizacao = rows.Rows[0]["Autorizacao"].ToString(),
                DataHoraDesbloq = Convert.ToDateTime(rows.Rows[0]["DataHoraDesbloq"]),
                IdCliente = Convert.ToInt32(rows.Rows[0]["IdCliente"]),
                IdVendedor = Convert.ToInt32(rows.Rows[0]["IdVendedor"]),
                IdLoja = Convert.ToInt32(rows.Rows[0]["IdLoja"]),
                ValorCompra = Convert.ToDecimal(rows.Rows[0]["ValorCompra"]),
                QtdeItens = Convert.ToInt32(rows.Rows[0]["QtdeItens"]),
                IdDesbloqTemp = new Guid(rows.Rows[0]["IdDesbloqTemp"].ToString()),
                ResponsavelDesbloq = rows.Rows[0]["ResponsavelDesbloq"].ToString(),
                NumPrevenda = rows.Rows[0]["NumPrevenda"].ToInt32(),
                StatusDesbloq = rows.Rows[0]["StatusDesbloq"].ToString(),
            };
            return desloqTemp;
        }

        /// <summary>
        /// With a null argument this returns without writing and without signalling anything.
        /// </summary>
        public static void InserirConveniadosDesbloqueioTemp(ConveniadoDesbloqueioTemp cdt)
        {
            if (cdt == null) return;
            DbHelper dh = new DbHelper();
            dh.ExecuteNonQueryObjeto<ConveniadoDesbloqueioTemp>(cdt, eTipoPersistencia.INSERT, eTipoReplicacao.DESCONSIDERAR_SALVAR_COM_TRIGGER_FUNCTION_INSERT, null, true);
        }

        /// <summary>
        /// Uses the same replication option as the insert, so the two paths differ only in INSERT
        /// versus UPDATE.
        /// </summary>
        public static void EditarConveniadosDesbloqueioTemp(ConveniadoDesbloqueioTemp cdt)
        {
            if (cdt == null) return;
            DbHelper dh = new DbHelper();
            dh.ExecuteNonQueryObjeto<ConveniadoDesbloqueioTemp> (cdt, eTipoPersistencia.UPDATE, eTipoReplicacao.DESCONSIDERAR_SALVAR_COM_TRIGGER_FUNCTION_INSERT, null, true);
        }
    }
}
