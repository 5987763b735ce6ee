/*
 * Reads every Numero and Contato pair from the Telefones table and returns them as a list of
 * Telefones through the Gerenciador mapper. The selected columns match the two properties.
 */
using System.Collections.Generic;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class Telefones
    {
        public string Numero { get; set; }

        public string Contato { get; set; }

        public static List<Telefones> Buscar()
        {
            var sql = new StringBuilder();

            sql.Append("Select Numero,Contato ");
            sql.Append("From Telefones ");

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            return Gerenciador.ListT<Telefones>(cmd);
        }
    }
}
