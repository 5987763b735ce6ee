/*
 * Runs SQL over one OleDb connection held per instance, and Iniciar must set that connection up
 * before any other call. Every command except ExeculteDataSet calls connectar first, which reopens
 * the connection whenever it is closed. ExeculteDataSet goes through ExeculteReader, so it reaches
 * connectar too. Because of this, ExeculteReader closing the connection after a load does not stop
 * later commands. ExeculteDataSet accepts only encrypted SQL that carries a marker and otherwise
 * returns an empty DataSet.
 */
using System.Data;
using PBM;
using System.Data.OleDb;
namespace WsPBM.Gerenciadores
{
    public class _PersIntegracao
    {
        /// <summary>
        /// Classe responsavel por conectar e persistir em MSSQL SERVER via OleDB provider, para execução de comando precisa passar a conexão no Init method.
        /// </summary>
        #region Atributos
        OleDbCommand commando;
        OleDbDataReader datread;
        OleDbDataAdapter datadapt;
        public string strconexao { get; set; }
        string sql;
        OleDbConnection cnn;
        #endregion

        #region Metodos
        /// <summary>
        /// Returns false only if building the connection throws, because connectar catches its own
        /// failures and its result is ignored here.
        /// </summary>
        public bool Iniciar(string Conection)
        {
            try
            {
                // This is a process-wide HTTP setting and has no effect on the OleDb connection.
                System.Net.ServicePointManager.Expect100Continue = false;
                strconexao = Conection;
                cnn = new OleDbConnection(Conection);
                connectar();
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// On failure the connection is rebuilt from strconexao and opened once more. False is
        /// returned either way, and a failure of the second attempt is swallowed.
        /// </summary>
        public bool connectar()
        {
            try
            {
                if (cnn.State != ConnectionState.Open)
                {
                    cnn.Open();
                }
                return true;
            }
            catch
            {
                try
                {
                    cnn = new OleDbConnection(strconexao);
                    cnn.Open();
                }
                catch { }
                return false;
            }

        }

        public object ExeculteScalar(string SqlCom)
        {
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            return commando.ExecuteScalar();
        }
        public void ExeculteNoQuery(string SqlCom)
        {
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            commando.ExecuteNonQuery();
        }
        public DataTable ExeculteReader(string SqlCom)
        {
            connectar();
            DataTable DT = new DataTable();
            OleDbCommand Cmd = new OleDbCommand(SqlCom, cnn);
            DT.Load(Cmd.ExecuteReader(CommandBehavior.CloseConnection));
            return DT;
        }

        public DataSet ExeculteDataSet(string SqlCrip)
        {
            DataSet DS = new DataSet();
            try
            {
                string SQLRetorno = Criptografia.DecryptPassword(SqlCrip);
                // The decrypted text must contain "<DETSQL>", and every occurrence is removed
                // before the query runs. Any failure, in decryption or in the query, yields an
                // empty DataSet.
                if (!SQLRetorno.Contains("<DETSQL>"))
                {
                    return DS;
                }
                DS.Tables.Add(ExeculteReader(SQLRetorno.Replace("<DETSQL>", "")));
                return DS;
            }
            catch
            {
                return DS;
            }
        }
        #endregion
    }
}
