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
            connectar();
            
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
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            return commando.ExecuteScalar();
        }
        public void ExeculteNoQuery(string SqlCom)
        {
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            commando.ExecuteNonQuery();
            _Replic R = new _Replic();
            R.GravaComando(Statica.CodEmpresa, PBM.Criptografia.EncryptPassword(SqlCom));
        }

        public void ExeculteNoQuerySR(string SqlCom, params object[] valores)
        {
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            foreach (object valor in valores)
                commando.Parameters.AddWithValue("?", valor);
            commando.ExecuteNonQuery();
        }

        public OleDbDataReader ExeculteReader(string SqlCom)
        {
            connectar();
            commando = new OleDbCommand(SqlCom, cnn);
            return commando.ExecuteReader();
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
