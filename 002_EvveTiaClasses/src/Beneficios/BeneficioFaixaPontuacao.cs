using System;
using System.Collections.Generic;
using System.Data;
using DalviZa.Db;
using DalviZa.Util;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Beneficios
{
    /// <summary>
    /// Sales bands of a benefit: from each sales amount upward (VendasAcimaIgual) the band earns
    /// GeraPontos points.
    /// </summary>
    public class BeneficioFaixaPontuacao
    {
        private static DbHelper _db = new DbHelper();

        public static DataTable BuscarFaixasPontuacao(int codBeneficio)
        {
            string sql = $"SELECT VendasAcimaIgual, GeraPontos FROM DETNEW..BeneficioFaixaPontuacao WHERE CodBeneficio = {codBeneficio}";
            var cmd = DbHelper.CriarComando(sql);
            return _db.GetDataTable(cmd, false);
        }

        /// <summary>
        /// Replaces every band of the benefit with the rows still present in the table. Errors are
        /// logged and rethrown, so the caller is told the save failed.
        /// </summary>
        public static void GravarFaixasPontuacao(DataRowCollection faixasPontuacao, int codBeneficio)
        {
            try
            {
                string insertValues = "";
                foreach (DataRow linha in faixasPontuacao)
                {
                    // Fields of a deleted DataRow cannot be read without a version, so deleted
                    // rows are skipped rather than read.
                    if (linha.RowState != DataRowState.Deleted)
                    {
                        decimal vendasAcimaIgual = Convert.ToDecimal(linha["VendasAcimaIgual"]);
                        int geraPontos = Convert.ToInt32(linha["GeraPontos"]);

                        // F2 plus the comma swap keeps the SQL literal culture-neutral: 1234.5
                        // under a comma-decimal culture becomes "1234,50", then "1234.50".
                        insertValues += $"({codBeneficio},{vendasAcimaIgual.ToString("F2").Replace(",", ".")},{geraPontos}),";
                    }

                }

                // The delete runs even when nothing is left to insert, so an empty or all-deleted
                // table clears every band of the benefit. Delete and insert run in one transaction,
                // so a failed insert leaves the old bands.
                var excluir = DbHelper.CriarComando("DELETE FROM DETNEW..BeneficioFaixaPontuacao WHERE CodBeneficio = @CodBeneficio");
                excluir.AddParametros("@CodBeneficio", codBeneficio);
                var comandos = new List<IDbCommand> { excluir };

                if (insertValues.Length > 0)
                {
                    // Drops the trailing comma left after the last "(...)," group.
                    insertValues = insertValues.Substring(0, insertValues.Length - 1);
                    comandos.Add(DbHelper.CriarComando($"INSERT INTO DETNEW..BeneficioFaixaPontuacao VALUES{insertValues}"));
                }
                _db.ExecuteNonQueryListaComandos(comandos, eTipoReplicacao.GeraUnica, null, true);
            }
            catch (Exception ex)
            {
                Log.GerarLog(ex, "Beneficio", "GravarFaixasPontuacao");
                throw;
            }

        }

        /// <summary>
        /// Failures are logged, not rethrown.
        /// </summary>
        public static void ExcluirFaixaPontuacao(int codBeneficio)
        {
            try
            {
                string deleteSql = $"DELETE FROM DETNEW..BeneficioFaixaPontuacao WHERE CodBeneficio = {codBeneficio} ";
                _db.ExecuteNonQuery(DbHelper.CriarComando(deleteSql), eTipoReplicacao.GeraUnica);
            }
            catch (Exception ex)
            {
                Log.GerarLog(ex, "Beneficio", "ExcluirFaixaPontuacao");
            }
        }
    }
}
