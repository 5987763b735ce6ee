/*
 * Basket numbers stored in DETNEW..Cesta. They are read as a full list or by pattern, and deleted
 * one at a time through the persistence helper, with NumCesta as the key.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class Cesta
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public String NumCesta { get; set; }

        public static List<Cesta> Buscar()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT NumCesta ");
            sql.Append("FROM Detnew..Cesta ");
            // NumCesta is text, so the order is textual: '10' comes before '9'.
            sql.Append("ORDER BY NumCesta ASC ");
            IDbCommand cmdbairros = DAL.ObjectCommand();
            cmdbairros.CommandText = sql.ToString();
            return Gerenciador.ListT<Cesta>(cmdbairros);
        }

        public static List<Cesta> Buscar(String numCesta)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select NumCesta ");
            sql.Append("From DETNEW..Cesta WHERE NumCesta like @numCesta");
            IDbCommand cmdbairros = DAL.ObjectCommand();
            cmdbairros.CommandText = sql.ToString();
            // The value is a LIKE pattern, so any wildcards come from the caller, such as '%12';
            // null becomes empty text and then matches only empty numbers.
            cmdbairros.Parameters.Add(DAL.ObjectParameter("@numCesta", numCesta ?? string.Empty));
            return Gerenciador.ListT<Cesta>(cmdbairros);
        }

        public static void Excluir(Cesta c)
        {
            DbHelper helper = new DbHelper();
            helper.ExecuteNonQueryObjeto<Cesta>(c, eTipoPersistencia.Apagar, eTipoReplicacao.Sim);
        }
    }
}
