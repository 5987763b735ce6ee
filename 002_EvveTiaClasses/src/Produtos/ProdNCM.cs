/*
 * Maps ProdNCM rows keyed by CodNCM. Buscar selects only CodNCM and Descricao, so UnidadeMedida is
 * left unset on the results, and Validar returns whatever Gerenciador.ExistsForeignKey reports for
 * the given instance.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System.Collections.Generic;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdNCM
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CodNCM { get; set; }
        public string Descricao { get; set; }
        public string UnidadeMedida { get; set; }
        
        public static List<ProdNCM> Buscar()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CodNCM,Descricao From ProdNCM ");
            return Gerenciador.ListT<ProdNCM>(sql);
        }

        public static bool Validar(ProdNCM ncm)
        {
            return Gerenciador.ExistsForeignKey(ncm);
        }

    }
}
