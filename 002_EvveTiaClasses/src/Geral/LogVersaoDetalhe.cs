/*
 * Reads every row of LogVersaoDetalhe into objects; IdLvd holds the Id of the LogVersao entry a
 * detail belongs to, which LogVersao.Busca uses to group them.
 */
using System.Collections.Generic;
using EvveTia.Classes.AcessoDados;
using DAL = EvveTia.Classes.AcessoDados.DAL;
namespace EvveTia.Classes.Geral
{
    public class LogVersaoDetalhe
    {
        public string IdLvd { get; set; }

        public string Local { get; set; }
        public string Descricao { get; set; }

        /// <summary>
        /// No filter is applied, so the list holds the details of every version, with each column
        /// copied through ToString.
        /// </summary>
        public static List<LogVersaoDetalhe> Busca()
        {
            var cmd = CommandSql.Select(
                "SELECT [IdLvd],[Local],[Descricao] " +
                " FROM [soldarenNEW].[dbo].[LogVersaoDetalhe]");

            var dt = DAL.GetDataTable(cmd);

            var lista = new List<LogVersaoDetalhe>();

            foreach (System.Data.DataRow row in dt.Rows)
            {
                var lv = new LogVersaoDetalhe()
                {
                    IdLvd = row["IdLvd"].ToString(),
                    Local = row["Local"].ToString(),
                    Descricao = row["Descricao"].ToString(),
                };


                lista.Add(lv);
            }

            return lista;

        }


    }
}
