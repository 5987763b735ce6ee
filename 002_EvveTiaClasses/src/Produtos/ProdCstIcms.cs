/*
 * Loads every Cst/Descricao row of ProdCstIcms in one query, mapped to objects by
 * Gerenciador.ListT.
 */
using System.Collections.Generic;
using System.Text;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdCstIcms
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public string Cst { get; set; }
        public string Descricao { get; set; }

        public static List<ProdCstIcms> Buscar()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select Cst,Descricao From DETNEW..ProdCstIcms ");
            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            return Gerenciador.ListT<ProdCstIcms>(cmd);
        }
    }
}
