/*
 * Loads every Cst code and its description from ProdCstPis into a list, using the DAL command and
 * Gerenciador mapping.
 */
using System.Collections.Generic;
using System.Data;
using System.Text;

using DalviZa.Db;

using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdCstPis
    {
        #region    Propriedades da Classe
        [Coluna(CHAVE_PRIMARIA = true)]
        public string Cst { get; set; }

        public string Descricao { get; set; }
        #endregion Propriedades da Classe

        #region    Metodos
        /// <summary>
        /// There is no filter or ORDER BY, so the rows come back in whatever order the database
        /// returns them.
        /// </summary>
        public static List<ProdCstPis> Buscar()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Select Cst,Descricao From DETNEW..ProdCstPis ");
            IDbCommand comando = DAL.ObjectCommand();
            comando.CommandText = sb.ToString();

            List<ProdCstPis> clista = Gerenciador.ListT<ProdCstPis>(comando);

            return clista;
        }
        #endregion Metodos
    }
}
