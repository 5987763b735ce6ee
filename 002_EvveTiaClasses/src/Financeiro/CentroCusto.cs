/*
 * Lists and looks up cost centres in the CentroCusto table, and writes and reads rows of
 * CAIXA..CadMovimento. Each of the three read queries selects the same five columns and turns a
 * NULL Agrupador or CmpRecLiq into 0, so the int properties get a number instead of a database
 * null. MaxCodigo and MaxMovCaixa return the current highest key of their table through
 * DataBaseExtensoes.GetMaxId. GravaMovCaixa replaces a movement row by deleting it and then
 * inserting it again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Data.Common;
using EvveTia.Classes.Base;
using EvveTia.Classes.Config;
using DalviZa.Db;

namespace EvveTia.Classes.Financeiro
{
    public class CentroCusto
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodCusto { get; set; }
        public String Descricao { get; set; } = string.Empty;
        public int Tipo { get; set; }
        public int Agrupador { get; set; }
        public int CmpRecLiq { get; set; }

        /// <summary>
        /// Display label with the code padded to four digits. For example, CodCusto 7 with
        /// Descricao "Sales" gives "0007 | Sales". PadLeft never cuts, so a five-digit code stays
        /// whole.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string CentroCustoFull => CodCusto.ToString().PadLeft(4, '0') + " | " + Descricao;

        public static List<CentroCusto> Listar(int tipo)
        { 
            var dbHelper = new DbHelper();
            var comando =
                DbHelper.CriarComando(
                    $"SELECT CodCusto, Descricao, Tipo, COALESCE(Agrupador, 0) as Agrupador, COALESCE(CmpRecLiq, 0) as CmpRecLiq From CentroCusto WHERE Tipo = @Tipo ORDER BY Descricao",
                    120, CommandType.Text);
            comando.AddParametros("@Tipo", tipo);
            var dt = dbHelper.GetListaObjetos<CentroCusto>(comando);
            return dt;
        }

        /// <summary>
        /// Returns the single object GetObjeto builds for that CodCusto; codCentroCusto is placed
        /// directly in the SQL text.
        /// </summary>
        public static CentroCusto Buscar(int codCentroCusto)
        {
            var dbHelper = new DbHelper();
            var r = dbHelper.GetObjeto<CentroCusto>(
                DbHelper.CriarComando(
                    $"SELECT CodCusto, Descricao, Tipo, COALESCE(Agrupador, 0) as Agrupador, COALESCE(CmpRecLiq, 0) as CmpRecLiq From CentroCusto WHERE CodCusto = {codCentroCusto}", 120,
                    CommandType.Text));
            return r;
        }


        /// <summary>
        /// Has no filter and no ORDER BY, so the rows come in whatever order the database returns
        /// them.
        /// </summary>
        public static List<CentroCusto> Listar()
        {
            var dbHelper = new DbHelper();
            var dt = dbHelper.GetListaObjetos<CentroCusto>(
                DbHelper.CriarComando(
                    $"SELECT CodCusto, Descricao, Tipo, COALESCE(Agrupador, 0) as Agrupador, COALESCE(CmpRecLiq, 0) as CmpRecLiq From CentroCusto", 120,
                    CommandType.Text));
            return dt;
        }

        public static int MaxCodigo()
        {
            // Returns the highest existing CodCusto, not the next free code.
            return Extension.ToInt32(DataBaseExtensoes.GetMaxId("DETNEW..CentroCusto", "CodCusto"));
        }
        public static int MaxMovCaixa()
        {
            return Extension.ToInt32(DataBaseExtensoes.GetMaxId("CAIXA..cadmovimento","Codigo_cov"));
        }

        /// <summary>
        /// Deletes any row with Codigo_cov equal to Codigo and then inserts the new one, so
        /// repeated calls with the same code leave a single row. The two statements run as separate
        /// ExecuteNonQuery calls. Codigo and Tipo are concatenated into the SQL as numbers, while
        /// Descricao and Texto are sent as parameters.
        /// </summary>
        public static void GravaMovCaixa(int Codigo, string Descricao, string Texto, int Tipo)
        {
            var dbhelper = new DbHelper();

            dbhelper.ExecuteNonQuery(
                DbHelper.CriarComando(
                    "DELETE FROM CAIXA..CadMovimento WHERE Codigo_cov =" + Convert.ToString(Codigo), 120,
                    CommandType.Text), eTipoReplicacao.JOB);

            var comandoInsert =
                DbHelper.CriarComando(
                    "INSERT INTO CAIXA..CadMovimento(Codigo_cov,Nome_cov,DescPadrao_cov,tipo_cov) VALUES(" + Convert.ToString(Codigo) + ",@Descricao,@Texto," +
                    Convert.ToString(Tipo) + ")", 120,
                    CommandType.Text);
            // The cast to object lets ?? choose DBNull.Value when the string is null, so the
            // column gets a database NULL.
            comandoInsert.AddParametros("@Descricao", (object)Descricao ?? DBNull.Value);
            comandoInsert.AddParametros("@Texto", (object)Texto ?? DBNull.Value);
            dbhelper.ExecuteNonQuery(comandoInsert, eTipoReplicacao.JOB);
        }

        public static DataTable BuscarMovCaixa()
        {         
            var dbhelper = new DbHelper();
     // Returns every movement row as a DataTable, ordered by Codigo_cov.
     var R = dbhelper.GetDataTable(                   
                DbHelper.CriarComando(
                    "SELECT Codigo_cov,Nome_cov,DescPadrao_cov,tipo_cov FROM CAIXA..CadMovimento order by Codigo_cov", 120,
                    CommandType.Text),false);
            return R;
        }

    }
}
