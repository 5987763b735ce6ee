/*
 * Reads states from the EstadosUF table in DETNEW, with code, name, abbreviation, interstate ICMS
 * rate and FCP rate, either as a full list ordered by abbreviation or one at a time. Each read
 * copies Sigla into UF and CodUf into CodEstado. GetEstadoAliqInterEstadual fetches only the
 * interstate rate.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;

namespace EvveTia.Classes.Geral
{
    public class EstadoUf
    {
        public int CodEstado { get; set; }
        public string UF { get; set; }
        public string Nome { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Estado => UF + " - " + Nome;
        public decimal AliqIcmsInterEsta { get; set; }        
        public decimal AliquotaFCP { get; set; }

        public static List<EstadoUf> GetEstados()
        {
            DataTable dataTable = new DbHelper().GetDataTable(
                DbHelper.CriarComando("SELECT [CodUf], [Nome], [Sigla], AliqIcmsInterEsta,AliquotaFCP FROM [DETNEW].[dbo].[EstadosUF] order by Sigla asc", 120, CommandType.Text), false);

            // Rates are converted with the invariant culture, so a text value "12.5" reads as 12.5
            // on any machine culture. A DBNull rate makes Convert.ToDecimal throw.
            return dataTable.Rows.Cast<DataRow>().Select(r => new EstadoUf { UF = r["Sigla"].ToString(), Nome = r["Nome"].ToString(), CodEstado = Convert.ToInt32(r["CodUf"]), AliqIcmsInterEsta = Convert.ToDecimal(r["AliqIcmsInterEsta"], CultureInfo.InvariantCulture), AliquotaFCP = Convert.ToDecimal(r["AliquotaFCP"], CultureInfo.InvariantCulture) }).ToList();
        }

        public static EstadoUf GetEstado(string uf)
        {
            // The abbreviation goes through LIKE, so % or _ in uf act as wildcards. A plain
            // abbreviation matches only its exact text.
            var cmd = DbHelper.CriarComando("SELECT [CodUf], [Nome], [Sigla], AliqIcmsInterEsta,AliquotaFCP FROM [DETNEW].[dbo].[EstadosUF]  where Sigla like @uf; ", 120, CommandType.Text);
            cmd.AddParametros("@uf", uf ?? string.Empty);
            DataTable dataTable = new DbHelper().GetDataTable(cmd, false);

            // Only the first row is used, and when nothing matches, Rows[0] throws.
            return new EstadoUf { UF = dataTable.Rows[0]["Sigla"].ToString(), Nome = dataTable.Rows[0]["Nome"].ToString(), CodEstado = Convert.ToInt32(dataTable.Rows[0]["CodUf"]), AliqIcmsInterEsta = Convert.ToDecimal(dataTable.Rows[0]["AliqIcmsInterEsta"], CultureInfo.InvariantCulture), AliquotaFCP = Convert.ToDecimal(dataTable.Rows[0]["AliquotaFCP"], CultureInfo.InvariantCulture) };
        }

        public static decimal GetEstadoAliqInterEstadual(string uf)
        {
            var cmd = DbHelper.CriarComando("SELECT AliqIcmsInterEsta FROM [DETNEW].[dbo].[EstadosUF] where Sigla like @uf; ", 120, CommandType.Text);
            cmd.AddParametros("@uf", uf ?? string.Empty);
            // ExecuteScalar takes the rate from the first matching row, and the value is converted
            // with the invariant culture as in GetEstados.
            return Convert.ToDecimal(new DbHelper().ExecuteScalar(cmd, false), CultureInfo.InvariantCulture);
        }

    }
}
