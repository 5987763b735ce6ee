/*
 * Reads every CodCEST and Descricao from DETNEW..ProdCEST and leaves mapping the rows into objects
 * to Gerenciador.ListT.
 */
using System.Collections.Generic;
using System.Text;
using DalviZa.Db;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Produtos { 
    [DataBase(NOME = "DETNEW..")]
    public class ProdCEST {
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CodCEST { get; set; }
        public string Descricao { get; set; }

        public static List<ProdCEST> Buscar()
        {
            StringBuilder scmd = new StringBuilder();
            scmd.Append("Select CodCEST,Descricao From DETNEW..ProdCEST ");
            var Comm = DAL.ObjectCommand();
            Comm.CommandText = scmd.ToString();
            return Gerenciador.ListT<ProdCEST>(Comm);
        }
    }
}
