/*
 * Keeps one address-book contact (name, four phone fields, email, address, city, state) tied to
 * the Agenda table of the HISTORICO database. MaxId yields the next free Codigo, Lista turns every
 * table row into a new Agenda, and Gravar passes one object to the shared persistence helper to
 * insert or update it. The class attributes mark the database prefix and mark Codigo as the
 * primary key.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "HISTORICO..")]
    public class Agenda
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long Codigo { get; set; }

        public string Nome { get; set; }

        public string TelComercial { get; set; }

        public string TelCelular { get; set; }

        public string TelResidiencial { get; set; }

        public string TelRamal { get; set; }

        public string Email { get; set; }

        public string Endereco { get; set; }

        public string Cidade { get; set; }

        public string UF { get; set; }

        /// <summary>
        /// Every string starts as "" so a new contact never holds null text; Codigo stays 0 until
        /// it is set.
        /// </summary>
        public Agenda()
        {
            Endereco = "";
            TelCelular = "";
            TelComercial = "";
            TelResidiencial = "";
            TelRamal = "";
            Nome = "";
            Email = "";
            UF = "";
            Cidade = "";
        }

        public static long MaxId()
        {
            // COALESCE turns the null maximum of an empty table into 0, so the first value is 1;
            // with a highest Codigo of 41 it returns 42.
            return Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(Codigo), 0) +1 FROM HISTORICO..AGENDA")));
        }

        public static List<Agenda> Lista()
        {
            var dt = DAL.GetDataTable(CommandSql.Select("SELECT [Codigo],[Nome],[TelComercial],[TelCelular],[TelResidiencial],[TelRamal],[Email],[Endereco],[Cidade],[UF] FROM [Historico].[dbo].[Agenda]"));


            var lista = new List<Agenda>();

            foreach (var row in dt.Rows.Cast<DataRow>())
            {
                // Each field is read by column name from the select above; ToString turns a
                // database null into an empty string.
                Agenda agenda = new Agenda()
                {
                    Cidade = row["Cidade"].ToString(),
                    Codigo = row["Codigo"].ToInt64(),
                    Email = row["Email"].ToString(),
                    Endereco = row["Endereco"].ToString(),
                    Nome = row["Nome"].ToString(),
                    TelCelular = row["TelCelular"].ToString(),
                    TelComercial = row["TelComercial"].ToString(),
                    TelRamal = row["TelRamal"].ToString(),
                    TelResidiencial = row["TelResidiencial"].ToString(),
                    UF = row["UF"].ToString()
                };
                lista.Add(agenda);
            }

            return lista;
        }

        public static void Gravar(Agenda a, int tipo = 0)
        {
            DbHelper helper = new DbHelper();
            // tipo 0 inserts, and any other value, such as 1 or -1, updates; the replication flag
            // is always Sim.
            helper.ExecuteNonQueryObjeto<Agenda>(a, tipo == 0 ? eTipoPersistencia.Inserir : eTipoPersistencia.Alterar, eTipoReplicacao.Sim);
        }
    }
}
