/*
 * Keeps the per-store settings of each distributor in DETNEW..DistribuidoresLoja, one row per
 * store and distributor pair. Listar reads every row, Gravar inserts a list as one block command,
 * and Excluir drops all store rows of a distributor. AtualizarLinhas adds a row for each company
 * in EmpresaNf that has none yet for the given distributor. Gravar only inserts, so rewriting a
 * distributor's rows means calling Excluir and then Gravar.
 */
using System.Collections.Generic;
using System.Data;
using EvveTia.Classes.AcessoDados;
using DalviZa;
using DalviZa.Db;
using DalviZa.Geral;


namespace EvveTia.Classes.Compras
{
    [DataBase(NOME = "DETNEW..")]
    public class DistribuidoresLoja
    {
        /// <summary>
        /// CodEmpresa and Distribuidor form the key; Distribuidor holds the Codigo of a
        /// Distribuidores row, which is what Distribuidores.Excluir deletes by.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public long Distribuidor { get; set; }
        public string CodPrincipal { get; set; }
        /// <summary>
        /// Codigo is not among the columns Listar selects, so listed objects keep it null.
        /// </summary>
        public string Codigo { get; set; }
        public string EndEletronico { get; set; }
        public string Login { get; set; }
        public string Senha { get; set; }
        public string CmpExt1 { get; set; }
        public string CmpExt2 { get; set; }
        /// <summary>
        /// Listar reads a null NumUltPed as 0, and AtualizarLinhas seeds new rows with 0.
        /// </summary>
        public long NumUltPed { get; set; }

        public static List<DistribuidoresLoja> Listar()
        {
            List<DistribuidoresLoja> distribuidores =
                new List<DistribuidoresLoja>();
           
            // Selects nine columns, read by index 0 to 8 in this order; Convert.ToString returns
            // an empty string for a null text column.
            using (IDataReader Distribuidoresxy = DAL
                .GetDataReader(CommandSql.Select("select codempresa,Distribuidor,CodPrincipal,EndEletronico,Login,Senha,CmpExt1,CmpExt2,COALESCE(NumUltPed,0) from DETNEW..distribuidoresloja")))
            {
            while (Distribuidoresxy.Read())
            {
                distribuidores.Add(new DistribuidoresLoja
                                       {
                                           CodEmpresa =
                                               System.
                                               Convert.
                                               ToInt32(
                                                       Distribuidoresxy.
                                                           GetValue(0)),
                                           Distribuidor =
                                               System.
                                               Convert.
                                               ToInt32(Distribuidoresxy.
                                                           GetValue(1)),
                                           CodPrincipal =
                                               System.
                                               Convert.
                                               ToString(Distribuidoresxy.
                                                            GetValue(2)),
                                           EndEletronico =
                                               System.
                                               Convert.
                                               ToString(Distribuidoresxy.
                                                            GetValue(3)),
                                           Login =
                                               System.
                                               Convert.
                                               ToString(Distribuidoresxy.
                                                            GetValue(4)),
                                           Senha =
                                               System.
                                               Convert.
                                               ToString(Distribuidoresxy.
                                                            GetValue(5)),
                                           CmpExt1 =
                                               System.
                                               Convert.
                                               ToString(Distribuidoresxy.
                                                            GetValue(6)),
                                           CmpExt2 =
                                               System.
                                               Convert.
                                               ToString(Distribuidoresxy.
                                                            GetValue(7)),
                                           NumUltPed =
                                               System.
                                               Convert.
                                               ToInt64(Distribuidoresxy.
                                                           GetValue(8))
                                       });
            }
            }

            return distribuidores;
        }
        /// <summary>
        /// Deletes every store row of the distributor, whatever the store.
        /// </summary>
        public static void Excluir(long Distibuidor)
        {
             DAL.ExecuteNonQuery(CommandSql.Select("DELETE FROM DETNEW..distribuidoresloja where Distribuidor ="+   Distibuidor.ToString()));
        }
        /// <summary>
        /// The whole list becomes one command from Gerenciador.InsertBlockCommand, run in a single
        /// DAL call.
        /// </summary>
        public static void Gravar(List<DistribuidoresLoja> Dists)
        {
            DAL.ExecuteNonQuery(Gerenciador.InsertBlockCommand< DistribuidoresLoja>(Dists));
        }
        public static void AtualizarLinhas(long Distribuidor)
        {
            // Inserts only the missing pairs. With companies 1, 2 and 3 in EmpresaNf and
            // distributor 9 already at store 2, rows (1, 9, 0) and (3, 9, 0) are added, and a
            // second call adds none. Columns other than CodEmpresa, Distribuidor and NumUltPed get
            // no values.
            DAL.ExecuteNonQuery(CommandSql.Select("insert into DETNEW..DistribuidoresLoja(CodEmpresa,Distribuidor,NumUltPed)  select CodEmpresa,'" + Distribuidor.ToString() + "',0 from DETNEW..EmpresaNf  where CodEmpresa not in(select CodEmpresa from DETNEW..DistribuidoresLoja where Distribuidor = " + Distribuidor.ToString() + ")"));
        }


    }
}
