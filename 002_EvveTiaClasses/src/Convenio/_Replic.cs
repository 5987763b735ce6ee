using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DalviZa.Db;

namespace EvveTia.Classes.Convenio
{
    /// <summary>
    /// Queues an (encrypted) SQL command for replication in Historico..COMANDOS: for one store, or for
    /// every store of the replication connections file when Loja is 0 or less.
    /// </summary>
    public static class _Replic
    {
        public static void GravaComando(int Loja, string SQL)
        {
            var lojas = Loja > 0 ? new List<int> { Loja }
                : ConexaoReplicacao.GetListConexaoReplic().Select(c => c.IdLoja).Concat(Loja == -1 ? new[] { -1 } : new int[0]).ToList();
            var db = new DbHelper();
            foreach (var loja in lojas)
            {
                var cmd = DbHelper.CriarComando("INSERT INTO Historico..COMANDOS(loja,indx,comando,guid) " +
                    "SELECT @loja, COALESCE(MAX(INDX),0)+1, @comando, @guid FROM Historico..COMANDOS WHERE LOJA=@loja");
                cmd.AddParametros("@loja", loja);
                cmd.AddParametros("@comando", SQL);
                cmd.AddParametros("@guid", Guid.NewGuid().ToString());
                db.ExecuteNonQuery(cmd);
            }
        }
    }
}
