/*
 * Loads every pairing of an outgoing CFOP with its incoming CFOP from CFOPVinculoNF into a list,
 * reading row by row from a data reader.
 */
using DalviZa.Db;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class CfopVinculoNF
    {
        public string CfopSaida { get; set; }
        public string CfopEntrada { get; set; }

        public static List<CfopVinculoNF> GetCadCFOP()
        {
            var sqlComand = new System.Text.StringBuilder();
            sqlComand.Append("Select CfopSaida,CfopEntrada ");
            sqlComand.Append("From CFOPVinculoNF ");
            List<CfopVinculoNF> lista = new List<CfopVinculoNF>();

            System.Data.IDbCommand cmd = EvveTia.Classes.AcessoDados.DAL.ObjectCommand();
            cmd.CommandText = sqlComand.ToString();

            // The reader is disposed on leaving the block; a null reader gives an empty list.
            using (System.Data.IDataReader dr = new DbHelper().GetDataReader(cmd, false))
            {
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        lista.Add(new CfopVinculoNF()
                        {
                            CfopSaida = dr.GetString(0),
                            CfopEntrada = dr.GetString(1)
                        });
                    }
                }
            }
            return lista;
        }
    }
}
