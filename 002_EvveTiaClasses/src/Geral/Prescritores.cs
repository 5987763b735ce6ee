/*
 * Reads prescriber data from SNGPC..Prescritores. FindPrescritor resolves a name from
 * registration, state and council. GetDT returns the raw table, and GetPrescritores turns it into
 * a list of objects by reading the raw column names. Buscar returns the same data with
 * property-named aliases, sorted by name. ListaConselhoPrescritor lists council codes from an
 * enumerator table.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "SNGPC..")]
    public class Prescritores : Gerenciador
    {
        [Coluna(CHAVE_PRIMARIA = true, NOME = "Id_Presc")]
        public float IdPresc { get; set; }

        [Coluna(NOME = "Nome_Presc")]
        public string NomePresc { get; set; }

        [Coluna(NOME = "Registro_Presc")]
        public string RegistroPresc { get; set; }

        [Coluna(NOME = "Uf_Presc")]
        public string UfPresc { get; set; }

        [Coluna(NOME = "Conselho_Presc")]
        public string ConselhoPresc { get; set; }

        public static string FindPrescritor(string registroPresc, string ufPresc, string conselhoPresc)
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("Select ");
            // Max over an empty match yields NULL, and Isnull turns it into '', so the ToString
            // call below gets a value even when no prescriber is found.
            sbSql.Append("Isnull(Max(Nome_Presc),'') NomePresc  ");
            sbSql.Append("From Sngpc..Prescritores ");
            sbSql.Append("Where Registro_Presc = @registroPresc ");
            sbSql.Append("And Uf_Presc = @ufPresc ");
            sbSql.Append("And Conselho_Presc = @conselhoPresc ");
            IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@registroPresc", registroPresc));
            cmd.Parameters.Add(DAL.ObjectParameter("@ufPresc", ufPresc));
            cmd.Parameters.Add(DAL.ObjectParameter("@conselhoPresc", conselhoPresc));

            return DAL.ExecuteScalar(cmd).ToString();
        }

        public static DataTable GetDT()
        {
            // Keeps the database column names; GetPrescritores reads rows by exactly these names,
            // so renaming a column here breaks it.
            return DAL.GetDataTable(CommandSql.Select("SELECT Id_Presc, Nome_Presc, Registro_Presc, Uf_Presc, Conselho_Presc FROM SNGPC..Prescritores"));
        }

        public static DataTable Buscar()
        {
            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("SELECT ");
            // Aliases match the property names rather than the database names, unlike GetDT.
            sbSql.Append("Id_Presc AS IdPresc, ");
            sbSql.Append("Nome_Presc AS NomePresc, ");
            sbSql.Append("Registro_Presc AS RegistroPresc, ");
            sbSql.Append("UF_presc AS UfPresc, ");
            sbSql.Append("Conselho_presc AS ConselhoPresc ");
            sbSql.Append("FROM Sngpc..Prescritores ORDER BY Nome_presc");
            IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            return DAL.GetDataTable(cmd);
        }

        public static List<Prescritores> GetPrescritores()
        {
            List<Prescritores> listaPresc = new List<Prescritores>();
            foreach (DataRow row in GetDT().Rows)
            {
                Prescritores presc = new Prescritores()
                {
                    ConselhoPresc = row["Conselho_Presc"].ToString(),
                    IdPresc = Convert.ToInt32(row["Id_Presc"]),
                    NomePresc = row["Nome_Presc"].ToString(),
                    RegistroPresc = row["Registro_Presc"].ToString(),
                    UfPresc = row["Uf_Presc"].ToString()
                };
                listaPresc.Add(presc);
            }

            return listaPresc;
        }

        public static List<String> ListaConselhoPrescritor()
        {

            StringBuilder sbSql = new StringBuilder();
            sbSql.Append("Select CodEnum ");
            sbSql.Append("From SoldarenNew..Enumeradores ");
            // Only enumerator rows with Numero 3 are read. Their CodEnum values are returned in
            // reader order.
            sbSql.Append("where Numero = 3 ");
            System.Data.IDbCommand cmd = DAL.ObjectCommand(sbSql.ToString());
            List<String> lstRetClasseTerApdo = new List<string>();
            using (IDataReader dr = DAL.GetDataReader(cmd))
            {
                // A null reader gives an empty list instead of an exception.
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        // GetString(0) requires CodEnum to be a non-null string column.
                        lstRetClasseTerApdo.Add(dr.GetString(0));
                    }
                }
            }
            return lstRetClasseTerApdo;
        }
    }
}
