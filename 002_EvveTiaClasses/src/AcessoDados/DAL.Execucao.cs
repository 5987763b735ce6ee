using System.Data;

namespace EvveTia.Classes.AcessoDados
{
    public partial class DAL
    {
        /// <summary>Runs the command on the local database only ("sem replicação"): nothing is replayed.</summary>
        public static object ExecuteNonQuerySR(IDbCommand objectCommand)
        {
            IDbConnection _Connection = ObjectConnection();
            try
            {
                _Connection.Open();
                objectCommand.Connection = _Connection;
                objectCommand.CommandTimeout = 12000;
                return objectCommand.ExecuteNonQuery();
            }
            finally
            {
                _Connection.Close();
            }
        }

        /// <summary>
        /// Runs the command locally and queues it for every store (replication for store 0 or less
        /// means all stores of the connections file); CodEmpresa is the store the program runs at.
        /// </summary>
        public static object ExecuteNonQueryAll(int CodEmpresa, IDbCommand objectCommand)
        {
            object retorno = ExecuteNonQuerySR(objectCommand);
            string comando = Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand));
            if (Classes.Geral.Geral.UsaReplicSiteConv)
                Convenio._Replic.GravaComando(0, comando);
            else if (!Replic.Url.Contains("localhost"))
                Replic.ExecultaComando(0, comando);
            return retorno;
        }
    }
}
