/*
 * Loads version log entries and attaches their detail rows in memory. Busca reads every LogVersao
 * row and, in a single query, every LogVersaoDetalhe row, then gives each entry the details whose
 * IdLvd equals its Id.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using EvveTia.Classes.AcessoDados;
using DAL = EvveTia.Classes.AcessoDados.DAL;
namespace EvveTia.Classes.Geral
{
    public class LogVersao
    {
        /// <summary>
        /// The defaults give an Id from _Guid.OidGuid, the current time, empty strings and an empty
        /// detail list, so details can be appended without a null check.
        /// </summary>
        public LogVersao()
        {
            Id = _Guid.OidGuid().ToString();
            DataRelease = DateTime.Now;
            Modulo = "";
            Titulo = "";
            Texto = "";
            logVersaoDetalhes = new List<LogVersaoDetalhe>();
        }

        public string Id { get; set; }
        public DateTime DataRelease { get; set; }
        public string Modulo { get; set; }
        public string Titulo { get; set; }
        public string Texto { get; set; }

        public List<LogVersaoDetalhe> logVersaoDetalhes { get; set; }


        public static List<LogVersao> Busca()
        {
            var cmd = CommandSql.Select(
                "SELECT [Id],[DataRelease],[Modulo],[Titulo],[Texto] " +
                " FROM [soldarenNEW].[dbo].[LogVersao]");

            var dt = DAL.GetDataTable(cmd);

            var lLogVersoes = new List<LogVersao>();
            // Details are fetched once before the loop and matched per entry with FindAll, which
            // scans the whole list for each entry.
            var lLogVersoesDetalhes = LogVersaoDetalhe.Busca();

            foreach (System.Data.DataRow row in dt.Rows)
            {
                var lv = new LogVersao()
                {
                    DataRelease = Convert.ToDateTime(row["DataRelease"]),
                    Id = row["Id"].ToString(),
                    Modulo = row["Modulo"].ToString(),
                    Texto = row["Texto"].ToString(),
                    Titulo = row["Titulo"].ToString(),
                };

                // The initializer keeps the constructor's empty list, so AddRange appends to it,
                // and an entry with no matching details keeps an empty list.
                lv.logVersaoDetalhes.AddRange(
                    lLogVersoesDetalhes.FindAll(o => o.IdLvd == lv.Id)
                    );
                lLogVersoes.Add(lv);
            }

            return lLogVersoes;

        }


    }
}
