/*
 * Keeps product lines (ProdLinha rows) together with their ProdLinhaSoldaren detail rows. Inserir
 * and Editar write the line row first and then call ProdLinhaSoldaren for the details, while
 * Deletar removes the details before the line row. Buscar and BuscarLinha read the line rows,
 * fetch the detail rows in one call, and attach them by CodLinha in memory. The three write
 * methods catch any exception and return false, and nothing shown wraps their steps in a
 * transaction, so a failure part way leaves the earlier statements applied.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data.SqlClient;
using System.Linq;

namespace EvveTia.Classes.Produtos
{
    public class ProdLinha
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        [Display(Name = "Código")]
        public int CodLinha { get; set; }
        [Display(Name = "Descrição")]
        public string Descricao { get; set; }
        [Display(Name = "GenericoSimilar")]
        public bool GenericoSimilar { get; set; }
        /// <summary>
        /// Not mapped to a column and starts as an empty list, so PrimeiroComprador and the lookups
        /// can use it on a fresh instance.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public List<ProdLinhaSoldaren> ProdLinhaDetalhes { get; set; } = new List<ProdLinhaSoldaren>();
        /// <summary>
        /// Gives the Comprador of the first detail row; when the list is empty or that Comprador is
        /// null, the text "COMPRADOR" is returned instead.
        /// </summary>
        public string PrimeiroComprador=>this.ProdLinhaDetalhes.FirstOrDefault()?.Comprador??"COMPRADOR";
        public static bool Inserir(ProdLinha obj)
        {
            try
            {
                // The new code is whatever Gerenciador.MaxValue returns for CodLinha, converted to
                // int, plus one; e.g. a result of 7 gives CodLinha 8, and the value is written
                // back onto obj so callers see it.
                obj.CodLinha = Gerenciador.MaxValue(new ProdLinha(), "CodLinha").ToInt32() + 1;
                // Single quotes in Descricao are doubled so they stay inside the SQL literal, and
                // GenericoSimilar is formatted through bool.ToString as 'True' or 'False'. A null
                // Descricao throws inside the try, so the method returns false.
                string sql = string.Format("INSERT INTO [DETNEW]..[ProdLinha] " +
                                            "([CodLinha]" +
                                            ",[Descricao]" +
                                            ", [GenericoSimilar])" +
                                            " VALUES " +
                                            "({0}" +
                                            ",'{1}'" +
                                            ", '{2}')", obj.CodLinha, obj.Descricao.Replace("'", "''"), obj.GenericoSimilar);
                DAL.ExecuteNonQuery(CommandSql.Select(sql));
                // Runs only after the insert succeeded; if it throws, the line row stays inserted
                // but the method still returns false.
                ProdLinhaSoldaren.CriarDetalhesInexistentes(obj.CodLinha);
                return true;
            }
            catch
            {
                return false;
            }
        }
        public static bool Editar(ProdLinha obj)
        {
            try
            {
                string sql = string.Format("UPDATE [DETNEW]..[ProdLinha]  "+
                                            "SET Descricao = '{0}', GenericoSimilar = '{1}' WHERE CodLinha = {2};",obj.Descricao.Replace("'","''"), obj.GenericoSimilar, obj.CodLinha);
                DAL.ExecuteNonQuery(CommandSql.Select(sql));
                // Missing details are created before the caller's list is applied, so
                // EditarLinhaDetalhe receives a line that has already been through
                // CriarDetalhesInexistentes.
                ProdLinhaSoldaren.CriarDetalhesInexistentes(obj.CodLinha);
                ProdLinhaSoldaren.EditarLinhaDetalhe(obj.ProdLinhaDetalhes);
                return true;
            }
            catch
            {
                return false;
            }
        }
       

        /// <summary>
        /// Returns true when at least one Produto row uses this code; e.g. a count of 3 gives true
        /// and 0 gives false.
        /// </summary>
        public static bool ContaFk(int codLinha)
        {
            long valor = DAL.ExecuteScalar(CommandSql.Select(String.Format("SELECT COUNT(*) FROM [DETNEW]..[Produto] WHERE CodLinha = {0};", codLinha))).ToInt64();
            return valor > 0;
        }
        public static bool Deletar(ProdLinha obj)
        {
            try
            {
                // Detail rows go first, and then the line row; if the second delete throws, the
                // details are already gone and false is returned.
                ProdLinhaSoldaren.DeletarLinhaDetalhe(obj.CodLinha);
                DAL.ExecuteNonQuery(CommandSql.Select(String.Format("DELETE FROM [DETNEW]..[ProdLinha] WHERE CodLinha = {0};", obj.CodLinha)));
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// codLinha is a comma-separated list: "3, 5" is trimmed and parsed piece by piece into
        /// "WHERE CodLinha in (3,5)", and the default empty string returns every row. A non-numeric
        /// piece makes int.Parse throw, and nothing here catches it.
        /// </summary>
        public static List<ProdLinha> Buscar(string codLinha="")
        {
            string where = string.Empty; 
            if (codLinha.Length>0)
                where += "WHERE CodLinha in (" + string.Join(",", codLinha.Split(',').Select(s => int.Parse(s.Trim()))) + ")";

            using (var dr = DAL.GetDataReader(CommandSql.Select("Select CodLinha, Descricao, GenericoSimilar From ProdLinha " + where + ";")))
            {
            List<ProdLinha> lst = new List<ProdLinha>();
            // Detail rows are read once, with argument 0, before the loop. Each line then keeps
            // only the entries whose CodLinha equals its own.
            List<ProdLinhaSoldaren> lstLinhaSoldaren = ProdLinhaSoldaren.GetLinhaDetalhes(0);
            while (dr.Read())
            {
                lst.Add(
                    new ProdLinha
                    {
                        CodLinha = dr["CodLinha"].ToInt32(),
                        Descricao = dr["Descricao"].ToString(),
                        GenericoSimilar = dr["GenericoSimilar"].ToBool(),
                        ProdLinhaDetalhes = lstLinhaSoldaren.FindAll(o=>o.CodLinha==dr["CodLinha"].ToInt32())
                    });
            }
            return lst;
            }
        }
        /// <summary>
        /// When no row matches, a blank ProdLinha is returned (CodLinha 0, null Descricao, empty
        /// detail list), never null; if several rows came back, the last one read would win.
        /// </summary>
        public static ProdLinha BuscarLinha(int CodLinha)
        {
            using (var dr = DAL.GetDataReader(CommandSql.Select(string.Format("Select CodLinha, Descricao, GenericoSimilar From ProdLinha WHERE CodLinha = {0}" , CodLinha))))
            {
            ProdLinha pLin = new ProdLinha();
            List<ProdLinhaSoldaren> lstLinhaSoldaren = ProdLinhaSoldaren.GetLinhaDetalhes(CodLinha);
            while (dr.Read())
            {
                pLin.CodLinha = dr["CodLinha"].ToInt32();
                pLin.Descricao = dr["Descricao"].ToString();
                pLin.GenericoSimilar = dr["GenericoSimilar"].ToBool();
                pLin.ProdLinhaDetalhes = lstLinhaSoldaren.FindAll(o => o.CodLinha == CodLinha);
            }
            return pLin;
            }
        }
    }
}
