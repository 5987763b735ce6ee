/*
 * Maps the CustoOperacional table in the Historico database, keyed by company, month and year
 * together, and reads the latest stored percentage for one company as a fraction.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "Historico..")]
    public class CustoOperacional
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int Mes { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int Ano { get; set; }

        public float Percentual { get; set; }

        /// <summary>
        /// Finds the company's greatest year, then the greatest month within that year, and returns
        /// the highest Percentual of that month divided by 100. For example, a stored 12.5 in month
        /// 3 of the latest year outranks month 12 of an earlier year and yields 0.125.
        /// </summary>
        public static float UltimoCusto(int codEmpresa)
        {
            StringBuilder cmdSql = new StringBuilder();

            cmdSql.Append("Select Max(Percentual) ");
            cmdSql.Append("From Historico..CustoOperacional ");
            cmdSql.Append("Where CodEmpresa = @1 ");
            cmdSql.Append("And Ano = (Select Max(Ano) From Historico..CustoOperacional Where CodEmpresa = @1) ");
            // The month subquery repeats the greatest-year filter; without it, the greatest month
            // of any year would be chosen.
            cmdSql.Append("And Mes = (Select Max(Mes) From Historico..CustoOperacional Where CodEmpresa = @1 And Ano = (Select Max(Ano) From Historico..CustoOperacional Where CodEmpresa = @1)) ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = cmdSql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codEmpresa));

            object obj = DAL.ExecuteScalar(cmd);

            // When the company has no rows, Max yields DBNull and the method returns 0 instead of
            // converting.
            return obj.GetType() == typeof(DBNull) ? 0 : Convert.ToSingle(obj) / 100;
        }
    }
}
