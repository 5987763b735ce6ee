/*
 * Reads molecule codes and descriptions, either from ProdMoleculas or from
 * sagsystem..CadMoleculas. It reads through DAL readers or through Gerenciador.ListT, which
 * receives the SQL in a StringBuilder. The class attributes mark DETNEW.. as its database and
 * CodMolecula as its key.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME="DETNEW..")]
    public class ProdMoleculas
    {
        [Coluna(CHAVE_PRIMARIA =true)]
        public long CodMolecula { get; set; }
        public string Descricao { get; set; }


        /// <summary>
        /// Instance method that keys every ProdMoleculas row by its code. A repeated code makes
        /// Dictionary.Add throw, and the casts require a bigint code and a non-null description.
        /// </summary>
        public Dictionary<long, ProdMoleculas> BuscarDic()
        {
            Dictionary<long, ProdMoleculas> listMol = new Dictionary<long, ProdMoleculas>();
            using (var ret = DAL.GetDataReader(CommandSql.Select("select CodMolecula,Descricao from ProdMoleculas")))
            {
                while (ret.Read())
                {
                    listMol.Add((long)ret[0], new ProdMoleculas() { CodMolecula = (long)ret[0], Descricao = (string)ret[1] });
                }
            }
            return listMol;
        }
        public static List<ProdMoleculas> Buscar()
        {
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append("select CodMolecula,Descricao from ProdMoleculas");
            return AcessoDados.Gerenciador.ListT<ProdMoleculas>(SQL);
        }
        /// <summary>
        /// Where is appended right after the table name with no space, so it must begin with one,
        /// as in " where CodMolecula &gt; 5".
        /// </summary>
        public static List<ProdMoleculas> Buscar(string Where)
        {
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append("select CodMolecula,Descricao from ProdMoleculas" + Where);
            return AcessoDados.Gerenciador.ListT<ProdMoleculas>(SQL);
        }

        /// <summary>
        /// Reads the highest code as text and parses it as int. A value that is not an int string,
        /// or one above int.MaxValue, makes int.Parse throw.
        /// </summary>
        public static int MaxCodigo()
        {
            return int.Parse(DAL.ExecuteScalar(CommandSql.Select("select max(CodMolecula) from ProdMoleculas")).ToString());
        }
        public static List<ProdMoleculas> BuscarMoleculas()
        {
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append("select CodMolecula,Descricao from sagsystem..CadMoleculas where CodMolecula > 0");
            return AcessoDados.Gerenciador.ListT<ProdMoleculas>(SQL);
        }
        /// <summary>
        /// Selects only CodProduto and CodMolecula, so Descricao is not read.
        /// </summary>
        public static List<ProdMoleculas> BuscarProdMolecula(long CodProduto)
        {
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append($"select CodProduto,CodMolecula from SAGSYSTEM..CadMoleculasProd where CodProduto = {CodProduto}");
            return AcessoDados.Gerenciador.ListT<ProdMoleculas>(SQL);
        }
        /// <summary>
        /// Unlike Buscar(string), this query already has a space before Where.
        /// </summary>
        public static List<ProdMoleculas> BuscarMoleculas(string Where)
        {
            System.Text.StringBuilder SQL = new System.Text.StringBuilder();
            SQL.Append("select CodMolecula,Descricao from sagsystem..CadMoleculas " + Where);
            return AcessoDados.Gerenciador.ListT<ProdMoleculas>(SQL);
        }
    }

}
