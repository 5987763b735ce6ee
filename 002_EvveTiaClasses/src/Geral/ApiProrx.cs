/*
 * Two lookup types that load their tables from the DETNEW database into typed lists. NFeNatOper
 * reads its whole table through Gerenciador.SelectTable. PbmConvenios runs an explicit select and
 * hands it to Gerenciador.ListT for mapping.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class NFeNatOper
    {
        public int CodNatOper { get; set; }
        public string Descricao { get; set; }
        public string Tipo { get; set; }

        public static List<NFeNatOper> Buscar()
        {
            return Gerenciador.SelectTable<NFeNatOper>();
        }
    }

    [DataBase(NOME = "DETNEW..")]
    public class PbmConvenios
    {
        public int CodPbm { get; set; }
        public string CodConv { get; set; }
        public string Descricao { get; set; }
        public int Tipo { get; set; }
        public int TipoPrc { get; set; }

        public static List<PbmConvenios> Buscar()
        {
            StringBuilder sbSql = new StringBuilder();
            // CodPbm is cast to int in SQL so the column fits the int property when ListT maps
            // rows by column name.
            sbSql.Append("Select cast(CodPbm as int)CodPbm, ");
            sbSql.Append("CodConv,Descricao,Tipo,TipoPrc ");
            sbSql.Append("From PbmConvenios ");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sbSql.ToString();
            // Rows are mapped by ListT by matching column names to properties; the select lists
            // every property.
            return Gerenciador.ListT<PbmConvenios>(cmd);

        }
    }
}
