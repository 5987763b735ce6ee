/*
 * Runs SQL against a separate integration server whose address is read from the W_EndServEstoque
 * setting in ConfigGeral. The constructor derives that server's connection string from the web
 * service's own. The three Execult methods share one pattern: they refuse when no server is
 * configured or connectar fails, and otherwise run the command and report success with an empty
 * Mensagem. Any exception is swallowed and replaced by a generic message.
 */
using PBM;
using System;
using System.Data;
using System.Data.SqlClient;

namespace WsPBM.Gerenciadores
{
    public class StaticaIntegra
    {
        private readonly _PersIntegracao _PerI = new _PersIntegracao();

        private bool Iniciado { get; set; }

        public StaticaIntegra()
        {
            Statica _stat = new Statica();
            _Persistencia persi = new _Persistencia();

            string serverIntegracao = Convert.ToString(persi.ExeculteScalar("SELECT COALESCE(Valor_Cfg, '') FROM soldarenNEW..ConfigGeral WHERE Chave_Cfg = 'W_EndServEstoque'"));
            string strConnec = PBM._Geral.ConfiguraWS.Conexao;
            // An empty setting leaves Iniciado false, so every later call returns "Sem servidor
            // configurado." without touching a database.
            if (string.IsNullOrEmpty(serverIntegracao))
            {
                this.Iniciado = false;
            }
            else
            {
                // Rebuilds the string segment by segment, swapping only the Data Source value
                // (matched case-insensitively) and keeping every other segment in its place.
                string[] strComp = strConnec.Split(';');
                strConnec = string.Empty;
                string pcon = string.Empty;
                foreach(string comp in strComp)
                {                    
                    if (!comp.ToLower().StartsWith("data source="))
                        strConnec = strConnec + pcon + comp;
                    else
                        strConnec = strConnec + pcon + "Data Source=" + serverIntegracao;
                    pcon = ";";
                }

                // Removes the existing Initial Catalog segment, including its trailing semicolon,
                // so the fixed catalog appended below is the only one. Example: "Data
                // Source=B;Initial Catalog=X;User ID=u" collects "Initial Catalog=X;", which
                // leaves "Data Source=B;User ID=u" and finally "Data Source=B;User ID=u;Initial
                // Catalog=soldarenNEW".
                int il = strConnec.ToUpper().IndexOf("INITIAL CATALOG=");
                if (il >= 0)
                {
                    string banco = strConnec[il].ToString();
                    while (il < strConnec.Length - 1)
                    {
                        il++;
                        banco = banco + strConnec[il].ToString();
                        if (strConnec[il] == ';')
                        {
                            break;
                        }
                    }
                    strConnec = strConnec.Replace(banco, string.Empty);
                }

                strConnec = strConnec + ";Initial Catalog=soldarenNEW";
                this._PerI.Iniciar(strConnec);

                this.Iniciado = true;
            }
        }

        public DataTable ExecultQuery(string SqlComando, out string Mensagem)
        {
            try
            {
                DataTable TabelaDados = new DataTable("TABLE");

                if (!this.Iniciado)
                {
                    Mensagem = "Sem servidor configurado.";
                    return null;
                }

                if ( !this._PerI.connectar() )
                {
                    Mensagem = "Não foi possível conexão com servidor de integração.";
                    return null;
                }

                // The name is set again after the reader returns, so the table handed back always
                // carries the name "TABLE".
                TabelaDados = this._PerI.ExeculteReader(SqlComando);
                TabelaDados.TableName = "TABLE";
                Mensagem = string.Empty;
                return TabelaDados;
            }
            catch
            {
            }
            Mensagem = "Não foi possível executar a operação no servidor de integração.";
            return null;
        }

        public bool ExecultNoQuery(string SqlComando, out string Mensagem)
        {
            try
            {
                if (!this.Iniciado)
                {
                    Mensagem = "Sem servidor configurado.";
                    return false;
                }

                if (!this._PerI.connectar())
                {
                    Mensagem = "Não foi possível conexão com servidor de integração.";
                    return false;
                }

                this._PerI.ExeculteNoQuery(SqlComando);
                Mensagem = string.Empty;
                return true;
            }
            catch { 

            }
            Mensagem = "Não foi possível executar a operação no servidor de integração.";
            return false;
        }

        /// <summary>
        /// A null return can mean either failure or a NULL scalar result; only an empty Mensagem
        /// marks success.
        /// </summary>
        public object ExecultScalar(string SqlComando, out string Mensagem)
        {
            try
            {
                object retorno = "";
                if (!this.Iniciado)
                {
                    Mensagem = "Sem servidor configurado.";
                    return null;
                }

                if (!this._PerI.connectar())
                {
                    Mensagem = "Não foi possível conexão com servidor de integração.";
                    return null;
                }

                retorno = this._PerI.ExeculteScalar(SqlComando) ;
                Mensagem = string.Empty;
                return retorno;
            }
            catch { }

            Mensagem = "Não foi possível executar a operação no servidor de integração.";
            return null;
        }

    }
}
