/*
 * Stores and reads transfer history rows in Historico..HistTransf. Inserir persists an object
 * through DbHelper, Buscar maps every row with a given Id into a list, and Excluir deletes those
 * rows.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System.Collections.Generic;
using System.Text;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "Historico..")]
    public class HistTransf
    {
        public int Id { get; set; }

        public int Status { get; set; }

        public string Responsavel { get; set; }

        public string Observacao { get; set; }

        public int Quantidade { get; set; }

        public System.DateTime? Data { get; set; }

        public static void Inserir(HistTransf Trans)
        {
            var manager = new DbHelper();
            // The insert is requested with local persistence only, through
            // eTipoReplicacao.SomenteLocal.
            manager.ExecuteNonQueryObjeto(Trans, eTipoPersistencia.Insert, eTipoReplicacao.SomenteLocal);
        }

        public static List<HistTransf> Buscar(int Id)
        {
            var sql = new StringBuilder();
            sql.Append(" SELECT Id,Quantidade,Status,Responsavel,Observacao,Data FROM Historico..HistTransf WHERE Id =" + Id);
            return Gerenciador.ListT<HistTransf>(sql);
        }

        public static void Excluir(int Id)
        {
            var sql = new StringBuilder();
            // Every row carrying this Id is removed, not just one.
            sql.Append(" DELETE FROM Historico..HistTransf WHERE Id =" + Id);
            DAL.ExecuteNonQuery(CommandSql.Select(sql.ToString()));
        }
    }
}
