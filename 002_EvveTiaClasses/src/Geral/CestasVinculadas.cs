using DalviZa.Db;
using System;

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Cestas Vinculadas a um Prevenda
    /// </summary>
    public class CestasVinculadas
    {
        /// <summary>
        /// Retorna - String NumCesta
        /// </summary>
        public string NumCesta { get; set; }

        /// <summary>
        /// Retorna - Numero Int64 da Prevenda
        /// </summary>
        public long NumPrevenda { get; set; }

        /// <summary>
        /// Retorna o NumPrevenda que está vinculada a númcesta passada
        /// </summary>
        public static Int64 BuscarPrevendaVinculada(String numCesta)
        {
            //SQL Retorna a Prevenda vinculada a partir da Número da Cesta
            var sql = new System.Text.StringBuilder();
            // Only pre-sales with status 'A' dated today count, so a link from an earlier day is
            // not found here.
            sql.Append("Select CestasVinculadas.NumPrevenda ");
            sql.Append($" From DETNEW..CestasVinculadas ");
            sql.Append($" INNER JOIN Detnew..Prevenda ON Prevenda.NumPrevenda = CestasVinculadas.NumPrevenda");
            // Leading spaces and zeros are stripped, so "0042" and "42" match the same stored
            // basket number. The date text comes from the current culture's short date format.
            sql.Append($" WHERE CestasVinculadas.NumCesta LIKE '{numCesta.TrimStart(new char[] { ' ', '0' }).Replace("'", "''")}' AND Prevenda.Status = 'A' AND Prevenda.Data BETWEEN '{DateTime.Now:d} 00:00:00' AND '{DateTime.Now:d} 23:59:59'");
            //Preenche DT
            var dt = new DbHelper().GetDataTable(DbHelper.CriarComando(sql.ToString()), false);
            //VERIFICA DT
            if (dt != null && dt.Rows.Count > 0) { return Convert.ToInt64(dt.Rows[0][0].ToString()); } else return 0;
        }

        /// <summary>
        /// Retorna a Cesta vinculada a um NumeroPrevenda
        /// </summary>
        public static String BuscarCestaVinculada(Int64 numPrevenda)
        {
            //SQL Retorna a Cesta vinculada a partir do Número da Prevenda
            var sql = new System.Text.StringBuilder();
            sql.Append("Select CestasVinculadas.NumCesta ");
            sql.Append($" From DETNEW..CestasVinculadas ");
            sql.Append($" INNER JOIN Detnew..Prevenda ON Prevenda.NumPrevenda = CestasVinculadas.NumPrevenda");
            // Returns an empty string when the pre-sale is not open, is not from today, or has no
            // basket.
            sql.Append($" WHERE CestasVinculadas.NumPrevenda = {numPrevenda} AND Prevenda.Status = 'A' AND Prevenda.Data BETWEEN '{DateTime.Now:d} 00:00:00' AND '{DateTime.Now:d} 23:59:59'");

            //Preenche DT
            var dt = new DbHelper().GetDataTable(DbHelper.CriarComando(sql.ToString()), false);
            //VERIFICA DT
            if (dt != null && dt.Rows.Count > 0) { return dt.Rows[0][0].ToString(); } else return string.Empty;
        }

        /// <summary>
        /// Inseri uma Cesta em uma PreVenda
        /// </summary>
        public static Boolean InserirCestaVinculada(String numCesta, Int64 numPrevenda)
        {
            var helper = new DbHelper();
            //Verifica se a Cesta esta vinculada a Prevenda aberta hoje
            if (BuscarPrevendaVinculada(numCesta) > 0) { return false; }
            //Inserir
            helper.ExecuteNonQuery(DbHelper.CriarComando($"INSERT INTO DETNEW..CESTASVINCULADAS(NumCesta,NumPrevenda) VALUES ('{numCesta.TrimStart(new char[] { ' ', '0' }).Replace("'", "''")}',{numPrevenda})"));
            return true;
        }

        /// <summary>
        /// Exclui Cesta de Venda da Prevenda
        /// </summary>
        public static void ExcluirCestaVinculada(Int64 numPrevenda)
        {
            var helper = new DbHelper();
            // Removes every basket linked to the pre-sale, whatever its date or status.
            helper.ExecuteNonQuery(DbHelper.CriarComando($"DELETE FROM DETNEW..CestasVinculadas WHERE NumPrevenda = {numPrevenda}"));
        }
    }
}
