/*
 * Reads and deletes product rows in ProdSngpc. Find loads one product by code. Delete goes through
 * DataBaseHelper with eTipoReplicacao.Manual. RetornaProdutoReceita takes a comma-separated list
 * of codes and loads those products. Each query selects a fixed column list, and IsBalancete is
 * not among the columns.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdSngpc
    {
        public int CodProduto { get; set; }
        public int UN { get; set; }
        public int ClasseTer { get; set; }
        public string Lista { get; set; }
        public int TipoRec { get; set; }
        /// <summary>
        /// Starts empty; RetornaProdutoReceita does not select CodDCB.
        /// </summary>
        public string CodDCB { get; set; } = string.Empty;

        public bool IsBalancete { get; set; }
        public static ProdSngpc Find(long codProduto)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select CodProduto,UN,ClasseTer,Lista,TipoRec, CodDCB ");
            sql.Append("From DETNEW..ProdSngpc WHERE CodProduto = " + codProduto);
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.Find<ProdSngpc>(cmd);

        }

        public static void Delete(long codProduto)
        {
            DataBaseHelper conn = new DataBaseHelper();
            conn.LimparParametros();
            StringBuilder sql = new StringBuilder();
            
            sql.Append("Delete From DETNEW..ProdSngpc ");
            sql.Append("where CodProduto =" + codProduto);
            conn.ExecuteNonQuery(sql, DalviZa.Db.eTipoReplicacao.Manual);

        }

        public static List<ProdSngpc> RetornaProdutoReceita(string produtos)
        {
            StringBuilder sql = new StringBuilder();

            List<string> codigos = new List<string>();
            // Null input counts as empty. Each item is trimmed of spaces and single quotes, and
            // items that are not numbers are dropped, so "'12', 34,x" yields 12 and 34.
            foreach (string item in (produtos ?? string.Empty).Split(','))
            {
                long codigo;
                if (long.TryParse(item.Trim().Trim('\''), out codigo))
                    codigos.Add(codigo.ToString());
            }

            sql.Append("Select CodProduto,UN,ClasseTer,Lista,TipoRec ");
            // Only reformatted parsed numbers are joined into the IN list.
            sql.Append("From DETNEW..ProdSngpc WHERE CodProduto in (" + string.Join(",", codigos) + ")");
            IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<ProdSngpc>(cmd);
        }
    }
}
