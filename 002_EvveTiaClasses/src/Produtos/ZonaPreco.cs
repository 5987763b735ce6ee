/*
 * Manages price zones (CodZona, Descricao) and reads which companies belong to each zone through
 * DETNEW..EmpresaNf.Codzona. Reads go through Gerenciador or DAL with CommandSql. Manipulacao
 * writes a zone through DbHelper object persistence with eTipoReplicacao.Matriz, giving each new
 * zone the highest existing code plus one.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;
using System.Text;
using DalviZa.Db;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Produtos { 
    public class ZonaPreco {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodZona { get; set; }
        public string Descricao { get; set; }

        public static List<ZonaPreco> Buscar()
        {
            StringBuilder scmd = new StringBuilder();
            // The table name has no database prefix, unlike the other queries here.
            scmd.Append("SELECT CodZona,Descricao FROM ZonaPreco ");
            return Gerenciador.ListT<ZonaPreco>(scmd);
        }
        /// <summary>
        /// Highest CodZona as an int; a null result converts to 0, so the first zone created gets
        /// code 1.
        /// </summary>
        public static int MaxCodigo()
        {
            object CodMax = Gerenciador.MaxValue<ZonaPreco>(new ZonaPreco(), "CodZona");
            return Convert.ToInt32(CodMax);
        }
        /// <summary>
        /// Codes of every company assigned to the zone, in reader order; empty when none.
        /// </summary>
        public static List<int> BuscaEmpZona(int CodZona)
        {
            List<int> Empzona = new List<int>();
            using (IDataReader rs = DAL.GetDataReader(CommandSql.Select(string.Format("Select CodEmpresa FROM Detnew..EmpresaNf where Codzona = {0}", CodZona))))
            {
                while (rs.Read())
                {
                    Empzona.Add(Convert.ToInt32(rs.GetValue(0)));
                }
            }
            return Empzona;
        }
        public static int BuscaCodigoZonaEmpresa(int codEmpresa)
        {
            return DAL.ExecuteScalar(CommandSql.Select(string.Format("Select Codzona from DETNEW..EmpresaNf where CodEmpresa = {0}", codEmpresa))).ToInt32();
        }
        /// <summary>
        /// Returns a zone with CodZona 0 and null Descricao when the code is not found; if several
        /// rows match, the last one read wins.
        /// </summary>
        public static ZonaPreco BuscaZonaById(int codZona)
        {
            ZonaPreco Zona = new ZonaPreco();
            using (IDataReader rs = DAL.GetDataReader(CommandSql.Select(string.Format("Select Codzona,Descricao from DETNEW..ZonaPreco where CodZona = {0}", codZona))))
            {
                while (rs.Read())
                {
                    Zona.CodZona = rs.GetValue(0).ToInt32();
                    Zona.Descricao = rs.GetValue(1).ToString();
                }
            }
            return Zona;
        }
        /// <summary>
        /// True only when companies use more than one distinct zone: a count of 1 is "01", giving 1
        /// and false, while "02" gives 2 and true.
        /// </summary>
        public static bool TemZonas()
        {
            return Convert.ToInt32("0" + DAL.ExecuteScalar(CommandSql.Select("Select Count(distinct Codzona) from DETNEW..EmpresaNf"))?.ToString()) > 1;

        }
        /// <summary>
        /// True when at least one company is assigned to the zone.
        /// </summary>
        public static bool TemEmpresa(int codZona)
        {
            return Convert.ToInt32("0" + DAL.ExecuteScalar(CommandSql.Select(string.Format("Select Count(CodEmpresa) from DETNEW..EmpresaNf where CodZona = {0}", codZona)))?.ToString()) > 0;

        }
        /// <summary>
        /// tipo 0 inserts o under a new code of MaxCodigo plus one, overwriting o.CodZona. tipo 1
        /// stores a change by deleting the row and inserting it again. Any other value deletes. Any
        /// exception returns false; otherwise the result is true.
        /// </summary>
        public static bool Manipulacao(int tipo, ZonaPreco o)
        {
            try
            {
                DbHelper dbHelper = new DbHelper();
                switch (tipo)
                {
                    case 0:
                        o.CodZona = MaxCodigo() + 1;
                        dbHelper.ExecuteNonQueryObjeto(o, eTipoPersistencia.Inserir, eTipoReplicacao.Matriz);
                        break;
                    case 1:
                        dbHelper.ExecuteNonQueryObjeto(o, eTipoPersistencia.Deletar, eTipoReplicacao.Matriz);
                        dbHelper.ExecuteNonQueryObjeto(o, eTipoPersistencia.Inserir, eTipoReplicacao.Matriz);
                        break;
                    default:
                        dbHelper.ExecuteNonQueryObjeto(o, eTipoPersistencia.Deletar, eTipoReplicacao.Matriz);
                        break;
                }
                return true;
            }
            catch
            {
                return false;
            }
        }
    }
}
