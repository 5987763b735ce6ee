using System.Data;
using System.Data.OleDb;
using PBM;
using static PBM._Geral;
using WsPBM;

namespace WsPBM.Gerenciadores
{
    public class _Persistencia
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
        readonly OleDbConnection cnn;
        #endregion

        #region Metodos
        public _Persistencia()
        {
            System.Net.ServicePointManager.Expect100Continue = false;
            strconexao = ConfiguraWS.Conexao;
            cnn = new OleDbConnection(ConfiguraWS.Conexao);
            Statica.CodEmpresa = ConfiguraWS.CodEmpresa;
            // The connection is tried here and closed again: each command opens it and closes
            // what it opened, so an instance holds no pooled connection between commands.
            connectar();
            cnn.Close();
            
        }
        public bool connectar()
        {
            if (cnn.State != ConnectionState.Open)
            {
                cnn.Open();
                cnn.ChangeDatabase(ConfiguraWS.sqlProdCbar);
            }
            return true;
        }

        public object ExeculteScalar(string SqlCom)
        {
            bool aberta = cnn.State == ConnectionState.Open;
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            try { return commando.ExecuteScalar(); }
            finally { if (!aberta) cnn.Close(); }
        }
        public void ExeculteNoQuery(string SqlCom)
        {
            bool aberta = cnn.State == ConnectionState.Open;
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            try { commando.ExecuteNonQuery(); }
            finally { if (!aberta) cnn.Close(); }
            _Replic R = new _Replic();
            R.GravaComando(Statica.CodEmpresa, PBM.Criptografia.EncryptPassword(SqlCom));
        }

        public void ExeculteNoQuerySR(string SqlCom, params object[] valores)
        {
            bool aberta = cnn.State == ConnectionState.Open;
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            foreach (object valor in valores)
                commando.Parameters.AddWithValue("?", valor);
            try { commando.ExecuteNonQuery(); }
            finally { if (!aberta) cnn.Close(); }
        }

        public OleDbDataReader ExeculteReader(string SqlCom)
        {
            // A reader that opened the connection closes it when the caller closes the reader; one
            // read while another reader holds it open leaves it open.
            bool aberta = cnn.State == ConnectionState.Open;
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            return commando.ExecuteReader(aberta ? CommandBehavior.Default : CommandBehavior.CloseConnection);
        }
        public OleDbDataAdapter ExeculteAdapter(string SqlCom)
        {
            connectar();
            datadapt= new OleDbDataAdapter(SqlCom, cnn);
            return datadapt;
        }
        #endregion
    }
}
