/*
 * Reads product/CodBarra pairs from the ProdCodBarra and Produto tables, either straight from the
 * database or through a static in-memory cache. Carregar fills the shared ListaGeral list from
 * both tables. FindAll and the string overload of Buscar load that cache on first use and then
 * search it. The other methods query the database on every call and never touch the cache.
 * CodigoBarraLivre reports whether a code string is absent from both tables.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using DalviZa.Db;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdCodBarra
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CodBarra { get; set; }

        /// <summary>
        /// Builds the filter by concatenating the numeric product code, so only ProdCodBarra rows
        /// are returned and Produto's own CodBarra column is not included.
        /// </summary>
        public static List<ProdCodBarra> Buscar(long CodProduto)
        {
            StringBuilder sql = new StringBuilder("SELECT CodProduto,CodBarra FROM ProdCodBarra where CodProduto = " + CodProduto.ToString());

            return Gerenciador.ListT<ProdCodBarra>(sql);
        }

        /// <summary>
        /// Reads from Produto rather than ProdCodBarra and keeps only codes of at least eight
        /// characters. For example, "78912345" is returned and "1234567" is not.
        /// </summary>
        public static List<ProdCodBarra> BuscarCodBarrasPrincipais()
        {
            StringBuilder sql = new StringBuilder("select CodProduto, CodBarra from DETNEW..Produto where LEN(CodBarra) >= 8");

            return Gerenciador.ListT<ProdCodBarra>(sql);
        }

        /// <summary>
        /// Shared cache used by FindAll and Buscar(string). An empty list counts as not loaded, so
        /// if the query returns no rows, every later lookup queries again.
        /// </summary>
        public static List<ProdCodBarra> ListaGeral = new List<ProdCodBarra>();
        public static void Carregar()
        {
            // UNION merges the two tables and drops pairs that appear in both. Empty and "0" codes
            // are excluded, so a cached lookup never matches them.
            StringBuilder sql = new StringBuilder("SELECT CodProduto,CodBarra FROM ProdCodBarra where CodBarra not in('','0') UNION Select CodProduto,CodBarra FROM Produto where CodBarra not in('','0')");
            List<ProdCodBarra> lista = Gerenciador.ListT<ProdCodBarra>(sql);
            ListaGeral = new List<ProdCodBarra>();
            // Replacing the reference rather than appending means a repeated call refreshes the
            // cache instead of duplicating entries.
            ListaGeral = lista;
            GC.Collect();
        }

        public static List<ProdCodBarra> FindAll(string CodBarra)
        {
            if (ListaGeral.Count == 0)
                Carregar();

            // Exact, case-sensitive string match against the cache. Returns an empty list, not
            // null, when nothing matches.
            return ListaGeral.FindAll(i => i.CodBarra == CodBarra);
        }

        /// <summary>
        /// Tries an exact string match first and then a numeric match, so leading zeros are
        /// ignored: "00789" finds a cached "789". When nothing matches, it returns a new instance
        /// with CodProduto 0 and CodBarra null rather than null.
        /// </summary>
        public static ProdCodBarra Buscar(string CodBarra)
        {
            if (ListaGeral.Count == 0)
                Carregar();

            ProdCodBarra CodBarras = new ProdCodBarra();
            var index = ListaGeral.FindIndex(i => i.CodBarra == CodBarra);
            if (index < 0)
            {
                try
                {
                    // Any exception from converting the key or a cached entry is swallowed by the
                    // catch below, and the method falls through to the empty instance.
                    long Cod2 = CodBarra.ToInt64();
                    // A key that converts to zero is answered at once with an empty instance,
                    // matching Carregar's exclusion of "0".
                    if (Cod2 == 0)
                        return CodBarras;

                    // Converts every cached entry on each search. An entry whose conversion throws
                    // ends the search, leading to the catch.
                    index = ListaGeral.FindIndex(i => i.CodBarra.ToInt64() == Cod2);
                    if (index >= 0)
                    {
                        CodBarras = ListaGeral[index];
                        return CodBarras;
                    }

                }
                catch { }

                return new ProdCodBarra();
            }
            CodBarras = ListaGeral[index];
            return CodBarras;
        }

        /// <summary>
        /// Reads every ProdCodBarra row directly from the database, bypassing ListaGeral and
        /// omitting Produto's codes.
        /// </summary>
        public static List<ProdCodBarra> Buscar()
        {
            DbHelper db = new DbHelper();
            return db.GetListaObjetos<ProdCodBarra>(DbHelper.CriarComando("SELECT CodProduto, CodBarra FROM detnew..ProdCodBarra", 120, CommandType.Text));
        }

        /// <summary>
        /// Uses a parameter, so the code string is sent as a value. The SQL GROUP BY and UNION
        /// already remove duplicates, and the LINQ GroupBy repeats that on the client, yielding one
        /// object per distinct pair.
        /// </summary>
        public static List<ProdCodBarra> ListProdCodBarra(string codBarra)
        {
            var sql = new StringBuilder();

            sql.Append("SELECT CodProduto,CodBarra ");
            sql.Append("FROM ProdCodBarra ");
            sql.Append("Where CodBarra = @codBarra ");
            sql.Append("Group By CodProduto,CodBarra ");
            sql.Append("UNION  ");
            sql.Append("Select CodProduto,CodBarra ");
            sql.Append("FROM Produto ");
            sql.Append("Where CodBarra = @codBarra ");
            sql.Append("Group By CodProduto,CodBarra ");

            var cmd = DAL.ObjectCommand(sql.ToString());
            cmd.Parameters.Add(DAL.ObjectParameter("@codBarra", codBarra));
            var resultado = Gerenciador.ListT<ProdCodBarra>(cmd);

            return resultado.GroupBy(prodCodBarra => new { prodCodBarra.CodBarra, prodCodBarra.CodProduto })
                .Select(grupo => new ProdCodBarra { CodBarra = grupo.Key.CodBarra, CodProduto = grupo.Key.CodProduto })
                .ToList();
        }

        /// <summary>
        /// Runs three count queries in one batch and returns true only when their sum is zero. A
        /// null argument is sent as an empty string. LIKE is used, so wildcard characters in the
        /// argument act as patterns. ProdCodBarra is counted twice, which does not change the zero
        /// test: counts of 1, 0 and 1 sum to 2 and give false.
        /// </summary>
        public static bool CodigoBarraLivre(string codigoBarra)
        {
            DbHelper dbHelper = new DbHelper();
            var cmd = DbHelper.CriarComando("select count(*)from DETNEW..ProdCodBarra where CodBarra like @codigoBarra;\r\n" +
                                "select count(CodProduto)from DETNEW..Produto where CodBarra like @codigoBarra;" +
                                "select count(CodProduto)from DETNEW..ProdCodBarra where CodBarra like @codigoBarra;",
                                120, CommandType.Text);
            cmd.AddParametros("@codigoBarra", codigoBarra ?? string.Empty);
            DataSet ds = dbHelper.GetDataSet(cmd, false);
            return ((ds.Tables[0].Rows[0][0].ToInt32()
                + ds.Tables[1].Rows[0][0].ToInt32())
                + ds.Tables[2].Rows[0][0].ToInt32()) <= 0;
        }
    }
}
