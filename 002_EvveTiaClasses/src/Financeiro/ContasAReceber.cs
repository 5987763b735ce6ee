using System;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;

namespace EvveTia.Classes.Financeiro
{
    /// <summary>An account receivable (DETNEW..ContasAReceber).</summary>
    [DataBase(NOME = "DETNEW..")]
    public class ContasAReceber : Contas
    {
        /// <summary>The next entry number, taken across all stores (as for ContasAPagar).</summary>
        public static long ProxNumLanc()
        {
            return Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(CAST(NumeroLanc as numeric)),0)+1 from DETNEW..ContasAReceber")));
        }
    }
}
