/*
 * Maps a per-computer version record in DETNEW.. and checks or saves it. The key is store,
 * computer name, IP and module; CheckCurrentVersion tests whether a row with that key also has a
 * given version, and SaveCurrentVersion writes a record by insert followed by update. LastCheck
 * starts at the time the object is created.
 */
using System;
using DalviZa.Db;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class PcCurrentVersion
    {
        private int _codEmpresa;

        /// <summary>
        /// Four properties are marked as primary key: CodEmpresa, PcName, PcIp and Modulo.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa
        {
            get { return _codEmpresa; }
            set { _codEmpresa = value; }
        }

        private string _pcName;

        [Coluna(CHAVE_PRIMARIA = true)]
        public string PcName
        {
            get { return _pcName; }
            set { _pcName = value; }
        }

        private string _pcIp;

        [Coluna(CHAVE_PRIMARIA = true)]
        public string PcIp
        {
            get { return _pcIp; }
            set { _pcIp = value; }
        }


        private string _currentVersion;

        public string CurrentVersion
        {
            get { return _currentVersion; }
            set { _currentVersion = value; }
        }
        /// <summary>
        /// Set from the local clock when the instance is created, unless assigned later.
        /// </summary>
        private DateTime _lastCheck = DateTime.Now;

        public DateTime LastCheck
        {
            get { return _lastCheck; }
            set { _lastCheck = value; }
        }

        [Coluna(CHAVE_PRIMARIA = true)]
        public Modulo Modulo { get; set; }

        /// <summary>
        /// True when at least one row matches all five values. Single quotes in the text arguments
        /// are doubled so they stay inside the SQL literals; a null argument becomes an empty
        /// string in String.Format, so the query compares that column with ''.
        /// </summary>
        public bool CheckCurrentVersion(string pcName, string pcIp, string currentVersion, Modulo modulo, int codEmpresa)
        {
            var cnt = new DbHelper().ExecuteScalar(DbHelper.CriarComando(string.Format("SELECT COUNT(PcName) " +
                                                                    "FROM DETNEW..PcCurrentVersion " +
                                                                    "WHERE PcName = '{0}' " +
                                                                    "AND PcIp = '{1}' " +
                                                                    "AND MODULO = {2} " +
                                                                    "AND CurrentVersion = '{3}' " +
                                                                    "AND CODEMPRESA = {4};",
                                                                    pcName?.Replace("'", "''"), pcIp?.Replace("'", "''"), (int)modulo, currentVersion?.Replace("'", "''"), codEmpresa), 120, System.Data.CommandType.Text), false).ToInt32();
            return cnt > 0;
        }


        /// <summary>
        /// Tries an insert, then an update of the same key, so the record ends up saved whether or
        /// not the row already existed. A failed insert (the row exists) is ignored; an exception
        /// from the update is swallowed and reported as false.
        /// </summary>
        public bool SaveCurrentVersion(PcCurrentVersion currentVersion)
        {
            try
            {
                try
                {
                    // Runs against the argument, not this instance; its exception is ignored so
                    // the update below still runs.
                    new DbHelper().ExecuteNonQueryObjeto(currentVersion, eTipoPersistencia.Salvar, eTipoReplicacao.SemReplicacao, null, true);
                }
                catch (Exception)
                {
                }
                // Runs even after a successful insert, so the row is written twice in that case.
                new DbHelper().ExecuteNonQueryObjeto(currentVersion, eTipoPersistencia.Atualizar, eTipoReplicacao.SemReplicacao, null, true);
                return true;
            }
            catch (Exception)
            {                
                return false;
            }


        }


    }


}
