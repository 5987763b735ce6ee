/*
 * Gives the data layer its access to a SQLite file, NFeDb.db, in the process's working directory,
 * creating the file and its two tables on first use. Commands and parameters are built from one
 * shared provider factory; callers fill them and pass them to an execute method, which opens a new
 * connection, binds and runs the command, and closes the connection in finally. Only GetDataReader
 * leaves a connection open after returning. The methods catch exceptions from their main work,
 * show them in a message box and return null or 0 instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;
using System.Windows.Forms;

namespace Max.Desktop.Dados
{
    public class PersistenciaDbLocal
    {
        /// <summary>
        /// Connections, commands, parameters and adapters all come from this factory, so the
        /// provider is chosen in one place.
        /// </summary>
        private static DbProviderFactory _dbFactory = SQLiteFactory.Instance;
        /// <summary>
        /// GetCurrentDirectory is read once when the class is initialised; it is the working
        /// directory at that moment, which need not be the executable's folder.
        /// </summary>
        private static readonly string _pathDB = Directory.GetCurrentDirectory() + "\\NFeDb.db";

        /// <summary>
        /// Calls ExistDB before each connection so the file and schema exist; the connection is
        /// returned unopened, and the caller opens and disposes it.
        /// </summary>
        private static IDbConnection ObjectConnection()
        {
            try
            {
                ExistDB();
                var connection = _dbFactory.CreateConnection();
                connection.ConnectionString = "Data Source = " + _pathDB + ";Version=3";
                return connection;
            }
            catch (Exception ex)
            {
                MessageBox.Show("ObjectConnection Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
        }

        /// <summary>
        /// Only the file's presence is tested: an existing file is used as it is, and the tables
        /// and indexes are created only in the run that creates the file.
        /// </summary>
        public static void ExistDB()
        {
            try
            {
                if (!File.Exists(_pathDB))
                {
                    SQLiteConnection.CreateFile(_pathDB);

                    using (IDbConnection bd = _dbFactory.CreateConnection())
                    {
                        bd.ConnectionString = "Data Source = " + _pathDB;
                        bd.Open();
                        var sql = "create table Parametrizacao(NumeroLoja int,CnpjEmpresa nvarchar(15) not null,UltimoNsuRetSefaz nvarchar(20),"+
                                                              "TipoAmbiente nvarchar(1),UF varchar(3),IntervaloImportacao int,StringConexaoLoja nvarchar(200),Replicacao nvarchar(5),CertDig BLOB,SenhaCertDig nvarchar(50), "+
                                                              "Primary key(CnpjEmpresa))";
                        // Each schema statement is bound directly to the already open bd
                        // connection instead of going through ExecuteNonQuery, which would open a
                        // separate connection per statement.
                        var cmd = ObjectCommand(sql);
                        cmd.Connection = bd;
                        cmd.ExecuteNonQuery();

                        cmd = ObjectCommand("Create Index IX_ParamCnpjEmpresa on Parametrizacao(CnpjEmpresa)");
                        cmd.Connection = bd;
                        cmd.ExecuteNonQuery();

                        // Id as INTEGER PRIMARY KEY AUTOINCREMENT lets SQLite assign the key,
                        // which is why LogErros.Insert omits it.
                        sql = "create table LogErros(Id INTEGER  NOT NULL PRIMARY KEY AUTOINCREMENT,Data Date, Hora nvarchar(20),Documento nvarchar(50),Texto nvarchar(1000))";
                        cmd = ObjectCommand(sql);
                        cmd.Connection = bd;
                        cmd.ExecuteNonQuery();

                        cmd = ObjectCommand("Create Index IX_LogErrosData on LogErros(Data)");
                        cmd.Connection = bd;
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("ExistDB Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }            
        }

        public static IDbDataAdapter ObjectDataAdapter()
        {
            try
            {
                return _dbFactory.CreateDataAdapter();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
        }

        public static IDbCommand ObjectCommand(string cmdText = "")
        {
            try
            {
                IDbCommand objectCommand = _dbFactory.CreateCommand();
                objectCommand.CommandText = cmdText;
                return objectCommand;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
        }

        /// <summary>
        /// Returns the affected row count boxed as object, or null after showing the error.
        /// </summary>
        public static object ExecuteNonQuery(IDbCommand objectCommand)
        {
            IDbConnection connection = ObjectConnection();
            try
            {
                connection.Open();
                objectCommand.Connection = connection;
                // CommandTimeout is in seconds, so 12000 allows a statement up to 200 minutes.
                objectCommand.CommandTimeout = 12000;
                return objectCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
            finally
            {
                connection.Close();
                connection.Dispose();
            }
        }

        /// <summary>
        /// Returns the first column of the first row; null means either a failed call or a query
        /// that produced no rows.
        /// </summary>
        public static object ExecuteScalar(IDbCommand objectCommand)
        {
            IDbConnection connection = ObjectConnection();
            try
            {
                connection.Open();
                objectCommand.Connection = connection;
                objectCommand.CommandTimeout = 12000;
                return objectCommand.ExecuteScalar();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
            finally
            {
                connection.Close();
                connection.Dispose();
            }
        }

        /// <summary>
        /// Runs the commands in list order on one connection and returns how many ran, or 0 on any
        /// failure; an empty list also returns 0, the same value as a failure. With Transacao true,
        /// a failure leaves the transaction uncommitted and it is disposed in finally, which rolls
        /// it back. Without it, earlier commands keep their effect: for three commands where the
        /// second fails, the first stays applied and 0 is returned.
        /// </summary>
        public static int ExecuteListCommand(List<IDbCommand> listCommand, bool Transacao = false)
        {
            IDbConnection connection = ObjectConnection();
            IDbTransaction transacao = null;
            try
            {
                connection.Open();
                if (Transacao)
                    transacao = connection.BeginTransaction();
                int i = 0;
                foreach (IDbCommand command in listCommand)
                {
                    i++;
                    command.Connection = connection;
                    // Each command here gets 120 seconds, two minutes, far less than the
                    // single-command methods allow.
                    command.CommandTimeout = 120;
                    command.Transaction = transacao;
                    command.ExecuteNonQuery();
                }
                // Commit happens only after every command succeeded; a throw in the loop skips it.
                if (transacao != null)
                    transacao.Commit();
                return i;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return 0;
            }
            finally
            {
                if (transacao != null)
                    transacao.Dispose();
                connection.Close();
                connection.Dispose();
            }
        }

        /// <summary>
        /// The value is assigned as given, so a null here is not turned into DBNull; callers that
        /// need SQL NULL convert it first, as UpdateUltimoNsuRetSefaz does.
        /// </summary>
        public static IDbDataParameter ObjectParameter(string parameterName, object value)
        {
            try
            {
                IDbDataParameter parameter = _dbFactory.CreateParameter();
                parameter.ParameterName = parameterName;
                parameter.Value = value;
                return parameter;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
        }

        /// <summary>
        /// Returns a filled table, an empty table when the query yields no rows, or null after an
        /// error, which is why Consulta checks both cases.
        /// </summary>
        public static DataTable GetDataTable(IDbCommand ObjectCommand)
        {
            IDbConnection connection = ObjectConnection();
            DataTable data = new DataTable();
            try
            {
                connection.Open();
                ObjectCommand.CommandTimeout = 12000;
                ObjectCommand.Connection = connection;                
                // DataTable.Load reads every row before the connection is closed in finally, so
                // the table stays usable after the connection is gone.
                data.Load(ObjectCommand.ExecuteReader());
                ObjectCommand.Dispose();
                return data;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
            finally
            {
                connection.Close();
                connection.Dispose();
            }
        }

        /// <summary>
        /// The connection stays open after this returns and is closed only when the caller closes
        /// the reader, because of CommandBehavior.CloseConnection; the caller owns the reader and
        /// must dispose it.
        /// </summary>
        public static IDataReader GetDataReader(IDbCommand ObjectCommand)
        {
            try
            {
                var connection = ObjectConnection();
                connection.Open();
                ObjectCommand.Connection = connection;
                // 120000 seconds is about 33 hours and 20 minutes.
                ObjectCommand.CommandTimeout = 120000;
                return ObjectCommand.ExecuteReader(CommandBehavior.CloseConnection);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Erro: " + ex.Message, "Atenção", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }
        }
    }
}
