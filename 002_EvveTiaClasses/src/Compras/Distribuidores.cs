/*
 * Maps rows of DETNEW..Distribuidores to objects and back. Listar reads every row. Gravar replaces
 * one distributor by deleting its code and inserting the object through DbHelper without
 * replication. Excluir removes a distributor together with its per-store rows in
 * DETNEW..distribuidoresloja, and ProxCodigo gives the next free code.
 */
using System.Collections.Generic;
using System.Data;
using EvveTia.Classes.AcessoDados;
using DalviZa;
using DalviZa.Db;

namespace EvveTia.Classes.Compras
{
    [DataBase(NOME = "DETNEW..")]
    public class Distribuidores
    {
        /// <summary>
        /// Gravar and Excluir delete by this code.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public long Codigo { get; set; }

        public string Nome { get; set; }
        public string Cnpj { get; set; }
        public string Condicao { get; set; }
        public int Prazo { get; set; }
        public float Repasse { get; set; }
        public string Email { get; set; }
        public float FatMinima { get; set; }
        public int DistCot { get; set; }
        public string CmpExt1 { get; set; }
        public string CmpExt2 { get; set; }
        public long CodPessoa { get; set; }
        public int MidiaCom { get; set; }


        public static List<Distribuidores> Listar()
        {
            List<Distribuidores> distribuidores = new List<Distribuidores>();

            // COALESCE turns nulls in FatMinima, DistCot, CodPessoa and MidiaCom into 0 so the
            // numeric conversions below get a value. Prazo and Repasse are not wrapped, so a null
            // there makes Convert throw. Null text columns come back as empty strings from
            // Convert.ToString.
            var strSql = "SELECT Codigo,Nome,Cnpj,Condicao,Prazo,Repasse,email,COALESCE(FatMinima,0) as FatMinima,COALESCE(DistCot,0) as DistCot,CmpExt1,CmpExt2,COALESCE(CodPessoa,0) as CodPessoa,COALESCE(MidiaCom,0) as MidiaCom from DETNEW..Distribuidores ";

            using (IDataReader Distribuidoresxy = DAL.GetDataReader(CommandSql.Select(strSql)))
            while (Distribuidoresxy.Read())
            {
                // GetValue indexes follow the SELECT column order, from 0 for Codigo through 12
                // for MidiaCom; changing the column list means shifting these.
                distribuidores.Add(new Distribuidores
                {
                    Codigo = System.Convert.ToInt64(Distribuidoresxy.GetValue(0)),
                    Nome = System.Convert.ToString(Distribuidoresxy.GetValue(1)),
                    Cnpj = System.Convert.ToString(Distribuidoresxy.GetValue(2)),
                    Condicao = System.Convert.ToString(Distribuidoresxy.GetValue(3)),
                    Prazo = System.Convert.ToInt32(Distribuidoresxy.GetValue(4)),
                    Repasse = System.Convert.ToSingle(Distribuidoresxy.GetValue(5)),
                    Email = System.Convert.ToString(Distribuidoresxy.GetValue(6)),
                    FatMinima = System.Convert.ToSingle(Distribuidoresxy.GetValue(7)),
                    DistCot = System.Convert.ToInt32(Distribuidoresxy.GetValue(8)),
                    CmpExt1 = System.Convert.ToString(Distribuidoresxy.GetValue(9)),
                    CmpExt2 = System.Convert.ToString(Distribuidoresxy.GetValue(10)),
                    CodPessoa = System.Convert.ToInt32(Distribuidoresxy.GetValue(11)),
                    MidiaCom = System.Convert.ToInt32(Distribuidoresxy.GetValue(12))
                });
            }

            return distribuidores;
        }
        /// <summary>
        /// Deletes and then inserts, so the call works whether or not the code already exists. The
        /// two steps go through separate helpers, DAL and DbHelper.
        /// </summary>
        public static void Gravar(Distribuidores Dist)
        {
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE FROM DETNEW..Distribuidores where Codigo ="  + Dist.Codigo.ToString()));
            DbHelper db = new DbHelper();
            db.ExecuteNonQueryObjeto(Dist, eTipoPersistencia.INSERIR, eTipoReplicacao.NAOREPLICAR);
        }

        public static void Excluir(Distribuidores Dist)
        {
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE FROM DETNEW..Distribuidores where Codigo ="  + Dist.Codigo.ToString())); 
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE FROM DETNEW..distribuidoresloja where Distribuidor ="  + Dist.Codigo.ToString()));

        }
        /// <summary>
        /// Takes the maximum plus one: codes 1, 2 and 7 give 8, and an empty table gives 1 through
        /// COALESCE.
        /// </summary>
        public static int ProxCodigo()
        {
            return System.Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("Select COALESCE(Max(Codigo),0) +1 FROM DETNEW..Distribuidores  ")));

        }
    }
}
