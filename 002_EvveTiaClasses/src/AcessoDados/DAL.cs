/*
 * Builds and runs ADO.NET commands against SQL Server through a shared connection string, and
 * mirrors successful writes to replication web services as SQL text. The local execution methods
 * open a fresh non-enlisting connection for each call, run the command, and close it in a finally
 * block. After a write succeeds, its parameters are inlined into literal SQL by ScriptReplicacao
 * or ScriptUpdDel. The result is encrypted and sent either to the Convenio replicator or to
 * Replic, depending on Geral.UsaReplicSiteConv. The methods ending in Serv skip the local database
 * and send the unencrypted inlined SQL to WsIntegra instead.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Transactions;
using System.Linq;

namespace EvveTia.Classes.AcessoDados
{
    public partial class DAL
    {
        /// <summary>
        /// Shared proxy used by every non-Convenio replication path. Its Url is checked for
        /// "localhost" to decide whether list commands and company-specific commands are
        /// replicated.
        /// </summary>
        public static WsReplic.WsGeral Replic = new WsReplic.WsGeral();
        /// <summary>
        /// Shared proxy for the Serv methods, which receive plain inlined SQL with no encryption.
        /// </summary>
        public static WsInteg.WsIntegrador WsIntegra = new WsInteg.WsIntegrador();

        /// <summary>
        /// Must be set before any connection method is called. Both connection factories append
        /// ";Enlist=false;", so connections never join an ambient System.Transactions transaction
        /// automatically.
        /// </summary>
        public static string StringConnection { get; set; }

        /// <summary>
        /// Returns an already opened connection that the caller owns and must dispose.
        /// ObjectConnection, by contrast, returns one that is not yet opened.
        /// </summary>
        public static IDbConnection ActiveConnection()
        {
            IDbConnection _Connection = new SqlConnection(StringConnection + ";Enlist=false;");
            _Connection.Open();
            return _Connection;
        }

        /// <summary>
        /// Copies every row of dataTable into tableName with SqlBulkCopy. Nothing is replicated,
        /// unlike the ExecuteNonQuery paths.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (ExecuteNonQuery)")]
        public static void BulkCopy(DataTable dataTable, string tableName)
        {
            // Read-committed isolation with the largest TimeSpan requested as the scope timeout.
            TransactionOptions TransactionOptions = new TransactionOptions
            {
                IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted,
                Timeout = TimeSpan.MaxValue
            };

            try
            {
                // The bulk connection carries Enlist=false, so it is not enlisted in this scope's
                // transaction by the connection string alone.
                using (TransactionScope TransactionScope = new TransactionScope(TransactionScopeOption.Required, TransactionOptions))
                {
                    using (SqlConnection BulkConnection = (SqlConnection)ActiveConnection())
                    using (SqlBulkCopy BulkCopy = new SqlBulkCopy(BulkConnection))
                    {
                        // SqlBulkCopy timeouts are in seconds, so this allows 1,200,000 seconds
                        // for the write.
                        BulkCopy.BulkCopyTimeout = 1200000;
                        BulkCopy.DestinationTableName = tableName;
                        BulkCopy.WriteToServer(dataTable);
                    }
                    // Complete is reached only if WriteToServer returned without throwing. Any
                    // other exception leaves the scope uncompleted and propagates.
                    TransactionScope.Complete();
                }
            }
            catch (TransactionAbortedException)
            {
                // On an aborted transaction, the ambient transaction is rolled back and the
                // original exception is rethrown to the caller.
                Transaction.Current.Rollback();
                throw;
            }
        }

        /// <summary>
        /// Runs every command in order on one shared connection and returns how many ran. An empty
        /// list returns 0 and replicates nothing. No transaction is opened here. If the second of
        /// three commands throws, the first stays applied locally, and because the flag is set,
        /// none of the three is replicated.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (ExecuteNonQuery)")]
        public static int ExecuteListCommand(List<IDbCommand> listCommand, bool Transacao = false)
        {
            bool Roolback = false;
            int NumComandos = 0;
            IDbConnection _Connection = ObjectConnection();

            try
            {
                _Connection.Open();

                // NumComandos counts before execution, but it is only returned when the loop
                // finishes, so the result always equals listCommand.Count.
                foreach (IDbCommand objectCommand in listCommand)
                {
                    NumComandos++;
                    objectCommand.Connection = _Connection;
                    // CommandTimeout is in seconds, so each command gets 120 seconds here, versus
                    // 12000 in ExecuteNonQuery.
                    objectCommand.CommandTimeout = 120;
                    objectCommand.ExecuteNonQuery();
                }

                return NumComandos;
            }
            catch
            {
                Roolback = true;
                throw;
            }
            finally
            {
                // Runs after the return value is computed, so replication happens only once all
                // commands have succeeded. Each command is inlined, encrypted and sent separately,
                // in list order.
                if (!Roolback)//ROOLBACK=TRUE NÃO PASSA AQUI!
                {
                    foreach (IDbCommand objectCommand in listCommand)//ROOLBACK=TRUE NÃO PASSA AQUI!
                    {
                        if (Classes.Geral.Geral.UsaReplicSiteConv) 
                        {
                            // With Transacao true, the Convenio branch sends nothing. The Replic
                            // branch below does not look at Transacao and still sends.
                            if (!Transacao)
                            {
                                //CASO SE TRATE DE UMA TRANSAÇÃO ESSE PROCESSO DEVE SER FEITO NA CLASSE DESTE
                                Convenio._Replic.GravaComando(Geral.Geral.NumeroLoja, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                            }
                        }
                        else
                        {
                            // Replication through Replic is skipped whenever its configured Url
                            // contains "localhost".
                            if (!Replic.Url.Contains("localhost"))//NÃO REPLICA SE O WS ESTIVER CONFIGURADO PARA LOCALHOST
                            {
                                Replic.ExecultaComando(Geral.Geral.NumeroLoja, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                            }
                        }
                    }
                }

                _Connection.Close();
                _Connection.Dispose();
                GC.Collect();
            }
        }

        /// <summary>
        /// Executes a single write and returns the affected row count boxed as object, then
        /// replicates it once it has succeeded.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (ExecuteNonQuery)")]
        public static object ExecuteNonQuery(IDbCommand objectCommand)
        {
            bool Roolback = false;
            IDbConnection _Connection = ObjectConnection();

            try
            {
                _Connection.Open();
                objectCommand.Connection = _Connection;
                // Timeout of 12000 seconds for this single command.
                objectCommand.CommandTimeout = 12000;
                return objectCommand.ExecuteNonQuery();
            }
            catch
            {
                Roolback = true;
                throw;
            }
            finally
            {
                if (!Roolback)//ROOLBACK=TRUE NÃO PASSA AQUI!
                {
                    if (Classes.Geral.Geral.UsaReplicSiteConv)
                    {
                        // The Convenio path records the command under store -1 here, not under
                        // Geral.NumeroLoja.
                        Convenio._Replic.GravaComando(-1, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                    }
                    else
                    {
                        // This overload sends to Replic without the localhost check used by the
                        // list and company variants.
                        Replic.ExecultaComando(Geral.Geral.NumeroLoja, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                    }
                }

                // The connection is closed but not disposed here, unlike ExecuteListCommand and
                // ExecuteScalar.
                _Connection.Close();
            }
        }

        /// <summary>
        /// Same as the single-command ExecuteNonQuery, but the replicated script is tagged with
        /// CodEmpresa instead of the default store number.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (ExecuteNonQuery)")]
        public static object ExecuteNonQuery(int CodEmpresa, IDbCommand objectCommand)
        {
            bool Roolback = false;
            IDbConnection _Connection = ObjectConnection();

            try
            {
                _Connection.Open();
                objectCommand.Connection = _Connection;
                objectCommand.CommandTimeout = 12000;
                return objectCommand.ExecuteNonQuery();
            }
            catch
            {
                Roolback = true;
                throw;
            }
            finally
            {
                if (!Roolback)//ROOLBACK=TRUE NÃO PASSA AQUI!
                {
                    //IGNORA A VERIFICAÇÃO DE REPLIC DESABILITADA PORQUE JÁ É UM COMANDO QUE ACEITA UM NUMERO DE EMPRESA DIFERENTE DA PADRÃO
                    if (Classes.Geral.Geral.UsaReplicSiteConv)
                    {
                        Convenio._Replic.GravaComando(CodEmpresa, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                    }
                    else
                    {
                        // Replication to Replic is skipped only when its Url contains "localhost".
                        if(!Replic.Url.Contains("localhost")) Replic.ExecultaComando(CodEmpresa, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                    }
                }

                _Connection.Close();
            }
        }

        /// <summary>
        /// Sends the inlined SQL to WsIntegra instead of executing it locally. A false result
        /// throws with the service's message. Otherwise a non-empty message is returned as a
        /// string, and an empty one as the integer 0, so callers can get either type.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (ExecuteNonQuery)")]
        public static object ExecuteNonQuerySRServ(IDbCommand objectCommand)
        {
            string Retorno = "";
            string SQL = ScriptReplicacao(objectCommand);

            if (!WsIntegra.ExecultNoQuery(SQL, out Retorno))
            {
                throw new Exception(Retorno);
            }

            if (!string.IsNullOrEmpty(Retorno))
            {
                return Retorno;
            }
            return 0;
        }

        /// <summary>
        /// Runs the command locally and returns its first column of the first row. Reads are never
        /// replicated.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (ExecuteEscalar)")]
        public static object ExecuteScalar(IDbCommand objectCommand)
        {
            IDbConnection _Connection = ObjectConnection();

            try
            {
                _Connection.Open();
                objectCommand.Connection = _Connection;
                objectCommand.CommandTimeout = 12000;
                return objectCommand.ExecuteScalar();
            }
            finally
            {
                _Connection.Close();
                _Connection.Dispose();
                GC.Collect();
            }
        }

        /// <summary>
        /// Returns the service's message string in place of the scalar whenever that message is
        /// non-empty. No exception is raised in that case.
        /// </summary>
        public static object ExecuteScalarServ(IDbCommand objectCommand)
        {
            string Retorno = "";
            string SQL = ScriptReplicacao(objectCommand);
            var Result = WsIntegra.ExecultScalar(SQL, out Retorno);

            if (!string.IsNullOrEmpty(Retorno))
            {
                return Retorno;
            }
            return Result;
        }

        /// <summary>
        /// Fills a new DataSet whose only table is named "Geral", with constraints and
        /// notifications suspended during the load.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (ExecuteNonQuery)")]
        public static DataSet GetDataAdapter(IDbCommand ObjectCommand)
        {
            DataSet ds = new DataSet();
            // Create a new instance of the command using the connection
            IDbConnection _Connection = ObjectConnection();
            try
            {
                _Connection.Open();
                ObjectCommand.Connection = _Connection;
                ObjectCommand.CommandTimeout = 120000;

                // Create a new adapter
                ds.EnforceConstraints = false;
                // Callers read the results from ds.Tables["Geral"], so this table name is part of
                // the method's contract.
                ds.Tables.Add("Geral");
                ds.Tables["Geral"].BeginLoadData();
                // The cast requires a SqlCommand. Any other IDbCommand implementation throws
                // InvalidCastException here.
                SqlDataAdapter da = new SqlDataAdapter((SqlCommand)ObjectCommand);

                // Use the Fill method to retrieve the data
                da.Fill(ds.Tables["Geral"]);
                ds.Tables["Geral"].EndLoadData();
                return ds;
            }
            finally
            {
                _Connection.Close();
                _Connection.Dispose();
            }
        }

        /// <summary>
        /// The opened connection is handed to the reader with CommandBehavior.CloseConnection. The
        /// caller must close or dispose the returned reader, and that closes the connection. No
        /// finally block closes it here.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (GetDataReader)")]
        public static IDataReader GetDataReader(IDbCommand ObjectCommand)
        {
            IDbConnection _Connection = ObjectConnection();
            _Connection.Open();
            ObjectCommand.Connection = _Connection;
            ObjectCommand.CommandTimeout = 120000;

            // Create the DataReader
            IDataReader _SqlDataReader = ObjectCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return _SqlDataReader;
        }

        /// <summary>
        /// Sends the inlined SQL to WsIntegra and returns the service's DataTable. A non-empty
        /// message is shown to the user, but the table is still returned.
        /// </summary>
        public static DataTable GetDataReaderServ(IDbCommand ObjectCommand)
        {
            string Retorno;
            string SQL = ScriptReplicacao(ObjectCommand);
            var _SqlDataReader = WsIntegra.ExecultReader(SQL, out Retorno);

            // Errors from the service surface only as this message box, not as an exception.
            if (!string.IsNullOrEmpty(Retorno))
            {
                Geral.Geral.Message.Show(Retorno);
            }

            return _SqlDataReader;
        }

        /// <summary>
        /// Loads the full reader into a DataTable and disposes the command before returning, so the
        /// command object cannot be reused after this call.
        /// </summary>
        [Obsolete("ESTE MÉTODO ESTA OBSOLETO. USE PROJETO (DalviZa) CLASSE (DbHelper) MÉTODO (GetDataTable)")]
        public static DataTable GetDataTable(IDbCommand ObjectCommand)
        {
            IDbConnection _Connection = ObjectConnection();
            DataTable _DataTable = new DataTable();

            try
            {
                _Connection.Open();
                ObjectCommand.CommandTimeout = 12000;
                ObjectCommand.Connection = _Connection;
                // The reader from ExecuteReader is consumed by Load. It is released when the
                // connection is closed in the finally block.
                _DataTable.Load(ObjectCommand.ExecuteReader());
                ObjectCommand.Dispose();
                return _DataTable;
            }
            catch (ArgumentException argEx)
            {
                string Erro = argEx.Message;
                throw;
            }
            finally
            {
                _Connection.Close();
                _Connection.Dispose();
                GC.Collect();
            }
        }

        /// <summary>
        /// Behaves the same as GetDataReaderServ: the message is shown, and the service's table is
        /// returned either way.
        /// </summary>
        public static DataTable GetDataTableServ(IDbCommand ObjectCommand)
        {
            string Retorno = "";
            string SQL = ScriptReplicacao(ObjectCommand);
            var Command = WsIntegra.ExecultReader(SQL, out Retorno);

            if (!string.IsNullOrEmpty(Retorno))
            {
                Geral.Geral.Message.Show(Retorno);
            }

            return Command;
        }

        public static IDbCommand ObjectCommand()
        {
            return new SqlCommand();
        }

        public static IDbCommand ObjectCommand(string cmdText)
        {
            return new SqlCommand(cmdText);
        }

        /// <summary>
        /// Requires that the connection really is a SqlConnection, otherwise the cast throws.
        /// </summary>
        public static IDbCommand ObjectCommand(string cmdText, IDbConnection connection)
        {
            return new SqlCommand(cmdText, (SqlConnection)connection);
        }

        public static IDbDataAdapter ObjectDataAdapter()
        {
            return new SqlDataAdapter();
        }

        /// <summary>
        /// With no type given, SqlParameter infers DbType from the value. An int becomes
        /// DbType.Int32 and is later inlined without quotes by the replication script builders.
        /// </summary>
        public static IDbDataParameter ObjectParameter(string parameterName, object value)
        {
            return new SqlParameter
            {
                ParameterName = parameterName,
                Value = value
            };
        }

        /// <summary>
        /// Setting SqlDbType also fixes DbType, which is what the replication builders branch on.
        /// </summary>
        public static IDbDataParameter ObjectParameter(string parameterName, object value, SqlDbType Tipo)
        {
            return new SqlParameter
            {
                ParameterName = parameterName,
                Value = value,
                SqlDbType = Tipo
            };
        }

        /// <summary>
        /// Sends one command to Replic for the given store, with no Convenio or localhost check and
        /// no local execution.
        /// </summary>
        public static void ReplicaCommando(int Loja, IDbCommand objectCommand)
        {
            Replic.ExecultaComando(Loja, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
        }

        /// <summary>
        /// Replicates each command without executing it locally, using the same branching as
        /// ExecuteListCommand when Transacao is false.
        /// </summary>
        public static void ReplicarListCommand(List<IDbCommand> listCommand)
        {
            foreach (var objectCommand in listCommand)
            {
                if (Classes.Geral.Geral.UsaReplicSiteConv)
                {
                    Convenio._Replic.GravaComando(Geral.Geral.NumeroLoja, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                }
                else
                {
                    if (!Replic.Url.Contains("localhost"))//NÃO REPLICA SE O WS ESTIVER CONFIGURADO PARA LOCALHOST
                    {
                        Replic.ExecultaComando(Geral.Geral.NumeroLoja, Config.Criptografia.EncryptPassword(ScriptReplicacao(objectCommand)));
                    }
                }
            }
        }

        /// <summary>
        /// Returns an unopened connection. Each data method opens it and closes it itself.
        /// </summary>
        private static IDbConnection ObjectConnection()
        {
            return new SqlConnection(StringConnection+ ";Enlist=false;");
        }

        /// <summary>
        /// Turns a parameterized command into literal SQL for replication. With no parameters, the
        /// text is returned as is. If the uppercased text contains "UPDATE" or "DELETE" anywhere,
        /// even inside an identifier, placeholder substitution is used. Otherwise the command is
        /// treated as an INSERT.
        /// </summary>
        private static string ScriptReplicacao(IDbCommand objectCommand)
        {
            int num = 0;
            bool isDate = false;
            StringBuilder SqlCmd = new StringBuilder();

            if (objectCommand.Parameters.Count == 0)
                return objectCommand.CommandText;
            else if (objectCommand.CommandText.ToUpper().Contains("UPDATE") || objectCommand.CommandText.ToUpper().Contains("DELETE"))
            {
                return ScriptUpdDel(objectCommand);
            }
            else
            {
                // The INSERT path keeps the text up to the first ')' and rebuilds VALUES from the
                // parameters in collection order, ignoring placeholders. Example: "INSERT INTO T
                // (A,B) VALUES (@A,@B)" with @A=5 (Int32) and @B="x'y" becomes "INSERT INTO T
                // (A,B) VALUES(5,'xy'); ". Parameters must therefore be added in column order.
                SqlCmd.Append(objectCommand.CommandText.Split(')').ToList()[0] + ") ");
                SqlCmd.Append("VALUES(");

                foreach (IDbDataParameter item in objectCommand.Parameters)
                {

                    num++;

                    if (item.Value == DBNull.Value)
                    {
                        // Each value is followed by a comma, except the last, which closes with
                        // "); ".
                        SqlCmd.Append("NULL" + (num < objectCommand.Parameters.Count ? "," : "); "));
                    }
                    else if (item.DbType == DbType.Int16 || item.DbType == DbType.Int32 || item.DbType == DbType.Int64 ||//VERIFICAÇÃO PARA TIPOS INTEIROS
                        item.DbType == DbType.Double || item.DbType == DbType.Currency || item.DbType == DbType.Decimal || item.DbType == DbType.VarNumeric || //VERIFICAÇÃO PARA TIPOS DOUBLE
                        item.DbType == DbType.Single) //VERIFICAÇÃO PARA TIPOS REAL
                    {
                        //TRABALHA COM CAMPOS DO TIPO EM NUMERO PARA ADICIONAR SEM ASPAS, POSSIBILITA A EXECUÇÃO DE AÇÕES NO BANCO DO CLIENTE
                        //EX.: VISITASITE.EMPRESA=1+VISITASITE.EMPRESA
                        SqlCmd.Append(item.Value.ToString().Replace(",", ".") + (num < objectCommand.Parameters.Count ? "," : "); "));
                    }
                    else if (item.DbType == DbType.DateTime || item.DbType == DbType.DateTime2)
                    {
                        isDate = true;
                        // Dates are written day-first, for example '31/12/2023 14:05:00'. isDate
                        // triggers the DMY prefix so the server parses them that way.
                        SqlCmd.Append("'" + ((DateTime)item.Value).ToString("dd/MM/yyyy HH:mm:ss").Replace("'", "") + "'" + (num < objectCommand.Parameters.Count ? "," : "); "));
                    }
                    else
                    {
                        // Strings and other types are quoted with single quotes removed, not
                        // doubled, so "O'Neil" is stored as 'ONeil'.
                        SqlCmd.Append("'" + item.Value.ToString().Replace("'", "") + "'" + (num < objectCommand.Parameters.Count ? "," : "); "));
                    }
                }

                var SQL = SqlCmd.ToString();
                // The prefix is added only once, and only when some parameter was a date and the
                // text does not already set a date format.
                if (isDate && !SQL.Contains("SET DATEFORMAT")) SQL = "SET DATEFORMAT DMY;" + SqlCmd;

                return SQL;
            }
        }

        private static string ScriptUpdDel(IDbCommand objectCommand)
        {
            int num = 0;
            bool isDate = false;
            // The appended space lets a parameter at the very end of the text match the "name "
            // pattern.
            string SqlCmd = objectCommand.CommandText + " ";

            if (objectCommand.Parameters.Count == 0)
                return objectCommand.CommandText;
            else
            {
                foreach (IDbDataParameter Param in objectCommand.Parameters)
                {
                    num++;

                    if (Param.Value == DBNull.Value)
                    {
                        // DBNull values become the bare keyword NULL in all three delimiter
                        // positions.
                        SqlCmd = SqlCmd.Replace(Param.ParameterName + " ", "NULL ");
                        SqlCmd = SqlCmd.Replace(Param.ParameterName + ",", "NULL,");
                        SqlCmd = SqlCmd.Replace(Param.ParameterName + ")", "NULL)");
                    }
                    else if (Param.DbType == DbType.DateTime || Param.DbType == DbType.DateTime2)
                    {
                        isDate = true;
                        // Same day-first format as the INSERT path, with the delimiter kept after
                        // the quoted date.
                        SqlCmd = SqlCmd.Replace(Param.ParameterName + " ", "'" + ((DateTime)Param.Value).ToString("dd/MM/yyyy HH:mm:ss").Replace("'", "") + "' ");
                        SqlCmd = SqlCmd.Replace(Param.ParameterName + ",", "'" + ((DateTime)Param.Value).ToString("dd/MM/yyyy HH:mm:ss").Replace("'", "") + "',");
                        SqlCmd = SqlCmd.Replace(Param.ParameterName + ")", "'" + ((DateTime)Param.Value).ToString("dd/MM/yyyy HH:mm:ss").Replace("'", "") + "')");
                    }
                    else
                    {
                        //VERIFICAÇÃO PARA TIPOS INTEIROS, DOUBLE E REAL
                        if (Param.DbType == DbType.Int16 || Param.DbType == DbType.Int32 || Param.DbType == DbType.Int64 ||
                            Param.DbType == DbType.Double || Param.DbType == DbType.Currency || Param.DbType == DbType.Decimal || Param.DbType == DbType.VarNumeric ||
                            Param.DbType == DbType.Single)
                        {
                            //TRABALHA COM CAMPOS DO TIPO EM NUMERO PARA ADICIONAR SEM ASPAS, POSSIBILITA A EXECUÇÃO DE AÇÕES NO BANCO DO CLIENTE
                            //Ex.: VISITASITE.EMPRESA=1+VISITASITE.EMPRESA
                            SqlCmd = SqlCmd.Replace(Param.ParameterName + " ", Param.Value.ToString().Replace(",", ".") + " ");
                            // Numbers are inlined unquoted, with any comma turned into a dot, so a
                            // Decimal 1,5 from a comma-decimal culture becomes 1.5.
                            SqlCmd = SqlCmd.Replace(Param.ParameterName + ",", Param.Value.ToString().Replace(",", ".") + ",");
                            SqlCmd = SqlCmd.Replace(Param.ParameterName + ")", Param.Value.ToString().Replace(",", ".") + ")");
                        }
                        else
                        {
                            //PODE INTERROMPER SE O STRING CONTIVER ESPAÇO, A VIRGULA E O PARENTESES SIGNIFICAM QUE O PARAMETRO TEM ESSA FORMATAÇÃO.
                            //ESSES CARACTERES FORAM INCLUDOS PARAR SUPORTAR A REPLICAÇÃO DE STR PARAMETRIZADO COMO:
                            //Ex.: objectCommand.CommandText.Append(" WHERE VENDA=" + Codigo.ToString("1 ,2,3"              + "+0"));
                            //Ex.: objectCommand.CommandText.Append(" WHERE VENDA=" + Codigo.ToString("1 ,2,3"              + ")+0"));
                            SqlCmd = SqlCmd.Replace(Param.ParameterName + " ", "'" + Param.Value.ToString().Replace("'", "") + "' ");
                            SqlCmd = SqlCmd.Replace(Param.ParameterName + ",", "'" + Param.Value.ToString().Replace("'", "") + "',");
                            // Before ')' the value is inserted without quotes. For example, "WHERE
                            // VENDA IN (@V)" with @V="1,2,3" becomes "WHERE VENDA IN (1,2,3)",
                            // which is the list form described above.
                            SqlCmd = SqlCmd.Replace(Param.ParameterName + ")", Param.Value.ToString().Replace("'", "") + ")");
                        }
                    }
                }

                // As in ScriptReplicacao, a date parameter adds SET DATEFORMAT DMY once, unless
                // the text already contains a date format setting.
                if (isDate && !SqlCmd.Contains("SET DATEFORMAT")) SqlCmd = "SET DATEFORMAT DMY;" + SqlCmd;

                return SqlCmd;
            }
        }
    }
}
