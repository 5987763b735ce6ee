/*
 * Queues SQL command text in Historico..COMANDOS, one row per target store, each row with a
 * per-store INDX and a new GUID. The store list comes from Conexoes.xml and is held in a static
 * field shared by all instances; TemServidor comes from WsServidor in Config.xml. Both methods
 * return without writing when no connections are loaded. Loja <= 0 targets every store, and a
 * positive Loja is handled differently by each method.
 */
using System.Collections.Generic;
using System.Data.OleDb;
using System.IO;
using System.Text;
using System.Xml.Serialization;

using System;

namespace WsPBM.Gerenciadores
{
    public class _Replic
    {

        private Statica _statica;
        /// <summary>
        /// Static and shared across instances. Each construction reloads it when the file exists;
        /// otherwise the previously loaded value, initially empty, is kept.
        /// </summary>
        private static XMLConexoes ArquivoConexao = new XMLConexoes();
        private _Persistencia _persistencia;

        private static bool TemServidor = false;
        public _Replic()
        {

            _statica = new Statica();
            _persistencia = new _Persistencia();
          
              // Reset on each construction so it reflects the Config.xml just read.
              TemServidor = false;

            if (System.IO.File.Exists(@"c:\SOLDAREN\Replic\Conexoes.xml"))
                ArquivoConexao = XMLConexoes.LoadFromFile(@"c:\SOLDAREN\Replic\Conexoes.xml");

            Config cfg = Config.LoadFromFile(@"c:\SOLDAREN\Replic\Config.xml");

            if (!string.IsNullOrEmpty(cfg.WsServidor))


            {
                TemServidor = true;
            }

        }

        public void GravaComando(int Loja, string SQL)
        {
          
            if (ArquivoConexao.Conexao.Count == 0)
                return;

            StringBuilder SB = new StringBuilder();
            if (Loja <= 0)
            {
                for (int x = 0; x < ArquivoConexao.Conexao.Count; x++)
                {
                    string GUID = Guid.NewGuid().ToString();
                    // INDX is the store's current maximum plus 1, so a store whose highest INDX is
                    // 7 gets 8, and a store with no rows gets 1. A store listed twice in
                    // Conexoes.xml would get the same INDX twice, because the inserts run after
                    // the loop.
                    int INDX = Convert.ToInt32(_persistencia.ExeculteScalar("SELECT COALESCE(MAX(INDX),0)+1 FROM Historico..COMANDOS WHERE LOJA=" + ArquivoConexao.Conexao[x].Loja.ToString()));
                    SB.Append(",(" + ArquivoConexao.Conexao[x].Loja.ToString() + "," + INDX.ToString() + ",'" + SQL.Replace("'", "''") + "','" + GUID + "')");

                }

                if (SB.Length > 0)
                {
                    // Drops the leading comma, turning ",(1,8,...),(2,3,...)" into a valid VALUES
                    // list.
                    SB.Remove(0, 1);
                    _persistencia.ExeculteNoQuerySR("INSERT INTO Historico..COMANDOS(loja,indx,comando,guid) values " + SB);

                }

                // Only -1 adds a row for store -1, and only when a server is configured; 0 targets
                // the listed stores alone.
                if (Loja == -1 & TemServidor)
                {


                    string GUID = Guid.NewGuid().ToString();
                    int INDX = Convert.ToInt32(_persistencia.ExeculteScalar("SELECT COALESCE(MAX(INDX),0)+1 FROM Historico..COMANDOS WHERE LOJA=" + (-1).ToString()));
                    _persistencia.ExeculteNoQuerySR("INSERT INTO Historico..COMANDOS(loja,indx,comando,guid) values(" + (-1).ToString() + "," + INDX.ToString() + ",'" + SQL.Replace("'", "''") + "','" + GUID + "')");

                }
            }
            else
            {

                // A positive Loja queues the command for that store only, even if it is not in
                // Conexoes.xml.
                string GUID = Guid.NewGuid().ToString();
                int INDX = Convert.ToInt32(_persistencia.ExeculteScalar("SELECT COALESCE(MAX(INDX),0)+1 FROM Historico..COMANDOS WHERE LOJA=" + Loja.ToString()));
                _persistencia.ExeculteNoQuerySR("INSERT INTO Historico..COMANDOS(loja,indx,comando,guid) values(" + Loja.ToString() + "," + INDX.ToString() + ",'" + SQL.Replace("'", "''") + "','" + GUID + "')");


            }

        }

        public void GravaComandoServ(int Loja, string SQL)
        {
            if (ArquivoConexao.Conexao.Count == 0)
                return;

            if (Loja <= 0)
            {
                foreach (var conn in ArquivoConexao.Conexao) 
                {
                    string GUID = Guid.NewGuid().ToString();
                    int INDX = Convert.ToInt32(_persistencia.ExeculteScalar("SELECT COALESCE(MAX(INDX),0)+1 FROM Historico..COMANDOS WHERE LOJA=" + conn.Loja.ToString()));




                    _persistencia.ExeculteNoQuerySR("INSERT INTO Historico..COMANDOS(loja,indx,comando,guid) values(" + conn.Loja.ToString() + "," + INDX.ToString() + ",'" + SQL.Replace("'", "''") + "','" + GUID + "')");

                }
            }
            else
            {
                    // Queues for every listed store except Loja. With stores 1, 2 and 3 and Loja
                    // 2, rows are written for 1 and 3; a Loja that is not listed gets rows for all
                    // stores.
                    foreach (var conn in ArquivoConexao.Conexao) 
                {
                    if (conn.Loja!= Loja)
                    {

                        string GUID = Guid.NewGuid().ToString();
                        int INDX = Convert.ToInt32(_persistencia.ExeculteScalar("SELECT COALESCE(MAX(INDX),0)+1 FROM Historico..COMANDOS WHERE LOJA=" + conn.Loja.ToString()));




                        _persistencia.ExeculteNoQuerySR("INSERT INTO Historico..COMANDOS(loja,indx,comando,guid) values(" + conn.Loja.ToString() + "," + INDX.ToString() + ",'" + SQL.Replace("'", "''") + "','" + GUID + "')");
                    }
                }
            }



        }

    }
}
