/*
 * Looks up municipalities and states in the Cidades and EstadosUf tables and returns them as
 * DataTables, mapped Cidades objects, lists or bare integer codes. Each method builds its own SQL
 * text, wraps it in an IDbCommand from DAL or CommandSql, and runs it through DAL or the
 * Gerenciador mapper. The methods share no state, so they can be called in any order. Selects that
 * feed Gerenciador name columns matching the class properties, while the DataTable methods return
 * raw rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class Cidades
    {
        /// <summary>
        /// Marked as the key column; the lookups by municipality below filter on it.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodMunicipio { get; set; }

        public string Nome { get; set; }

        public string UF { get; set; }

        public int CodUf { get; set; }

        /// <summary>
        /// Recuperar a aliquota do estado referente ao FCP
        /// </summary>
        /// <param name="sigla">Sigla do estado</param>
        /// <returns>Porcentagem da aliquota</returns>
        public static float UfAliquotaFCP(string sigla)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(@"Select AliquotaFCP From EstadosUf Where Sigla = @sigla ");
            IDbCommand cmd = DAL.ObjectCommand(sql.ToString());
            // A null sigla is sent as an empty string rather than as a null parameter.
            cmd.Parameters.Add(DAL.ObjectParameter("@sigla", sigla ?? string.Empty));
            return Convert.ToSingle(DAL.ExecuteScalar(cmd));
        }
        
        /// <summary>
        /// Listar as cidades tendo como referencia a sigla do estado (campo UF)
        /// </summary>
        /// <param name="sigla">Sigla do estado</param>
        public DataTable ListarCidades(String sigla)
        {
            // Quotes in sigla are doubled so the value stays inside the SQL literal, e.g. O'X
            // becomes 'O''X'. A null sigla concatenates as nothing, giving UF=''.
            return DAL.GetDataTable(CommandSql.Select(@"SELECT CodMunicipio,Nome FROM Cidades Where UF='" + sigla?.Replace("'", "''") + "' order by Nome"));
        }

        /// <summary>
        /// Listar as cidades tendo como referencia o codigo do estado (campo CodUf)
        /// </summary>
        /// <param name="codUf">Codigo do estado</param>
        public static List<Cidades> ListarCidades(int codUf)
        {
            // codUf is written inside quotes, so codUf 52 yields the filter CodUf= '52'.
            var tabela = DAL.GetDataTable(CommandSql.Select(string.Format(@"SELECT CodMunicipio,Nome FROM Cidades Where CodUf= '{0}' order by Nome", codUf)));
            // Only CodMunicipio and Nome are filled, so each returned Cidades has CodUf 0 and UF
            // null.
            var ltCidades = tabela.Rows.Cast<DataRow>().Select(r => new Cidades
            {
                CodMunicipio = Convert.ToInt32(r["CodMunicipio"]),
                Nome = r["Nome"].ToString(),
            }).ToList();
            return ltCidades;
        }

        /// <summary>
        /// Listar ufs 
        /// </summary>
        public DataTable ListarUfs()
        {
            // Distinct keeps one row per CodUf and UF pair found among the cities, sorted by UF.
            return DAL.GetDataTable(CommandSql.Select(@"SELECT Distinct CodUf, UF FROM Cidades ORDER BY Uf"));
        }

        public static List<Cidades> Buscar()
        {
            var sql = new StringBuilder();

            sql.Append("Select CodMunicipio,Nome,CodUf,UF ");
            sql.Append("From Cidades ");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<Cidades>(cmd);
        }

        public static Cidades Buscar(int CodMunicipio)
        {
            var sql = new StringBuilder();

            // The integer goes straight into the text, e.g. 5208707 gives "Where CodMunicipio =
            // 5208707".
            sql.Append(string.Format("Select CodMunicipio,Nome,CodUf,UF From Cidades Where CodMunicipio = {0}", CodMunicipio));

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.Find<Cidades>(cmd);
        }

        public static Cidades Buscar(string UF)
        {
            var sql = new StringBuilder();

            sql.Append("Select CodMunicipio,Nome,CodUf,UF ");
            sql.Append("From Cidades ");
            sql.Append("Where UF = @uf");

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            // Find returns a single Cidades, although many city rows can share one UF.
            cmd.Parameters.Add(DAL.ObjectParameter("@uf", UF ?? string.Empty));

            return Gerenciador.Find<Cidades>(cmd);
        }

        public static List<Cidades> BuscarPorEstado(int codEstado)
        {
            var sql = new StringBuilder();

            // Same select as Buscar(int), but filtered on CodUf, so it lists every city of that
            // state.
            sql.Append(string.Format("Select CodMunicipio,Nome,CodUf,UF From Cidades Where CodUf = {0}", codEstado));

            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<Cidades>(cmd);
        }

        public static int BuscarCodGoiania(int CodMunicipio)
        {
            try
            {
                // COALESCE turns a null CodGoiania into 0.
                return Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select(
                @"Select COALESCE( CodGoiania,0) from Cidades Where CodMunicipio =" + CodMunicipio)));
            }
            catch
            {
                // Any exception during the query or the conversion also returns 0, so a failure
                // looks the same as a missing code.
                return 0;
            }
        }

        /// <summary>
        /// This query names SoldarenNEW..Cidades directly. Max picks one code when several cities
        /// share the same UF and name.
        /// </summary>
        public static int Buscar(string uf, string nomeCidade)
        {
            var sql = new StringBuilder();

            sql.Append("Select Max(CodMunicipio) ");
            sql.Append("From SoldarenNEW..Cidades ");
            sql.Append("Where UF = @uf ");
            sql.Append("And  Nome = @nomeCidade ");
                        
            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            cmd.Parameters.Add(DAL.ObjectParameter("@uf", uf));
            cmd.Parameters.Add(DAL.ObjectParameter("@nomeCidade", nomeCidade));

            var retorno = DAL.ExecuteScalar(cmd);

            // Empty text, as a NULL from Max gives when no row matches, becomes 0. Otherwise the
            // text is converted, e.g. "5208707" gives 5208707.
            return string.IsNullOrEmpty(retorno.ToString()) ? 0 : retorno.ToString().ToInt32();
        }
    }
}
