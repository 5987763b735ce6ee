/*
 * Runs SQL Server commands and maps their results to objects. Every command passes through
 * Preparar, which attaches a connection from Url when the command has none, adds any parameters
 * queued with AddParametros and opens the connection. Fechar later closes that connection unless
 * the command belongs to a transaction. Writes go through ExecuteNonQueryListaComandos, which runs
 * them in one transaction. Reads return DataSets, readers or entity lists built by LerObjetos and
 * Converter. UrlBanco and the replication list are static and shared by every instance.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Text;

namespace DalviZa.Db
{
    /// <summary>
    /// Runs commands on SQL Server through SqlClient. The connection string is the one given to
    /// the constructor, or the program-wide UrlBanco.
    /// </summary>
    public class DataBaseHelper
    {
        /// <summary>Connection string of the program's own database.</summary>
        public static string UrlBanco;

        /// <summary>Connections of the stores this one replicates to (Replic\Conexoes.xml).</summary>
        public static List<ConexaoReplicacao> _conexoesReplicacoes = new List<ConexaoReplicacao>();

        private readonly string _url;
        /// <summary>
        /// Queued parameters. Preparar moves them onto the next command it prepares and then
        /// empties the list, so each is used once.
        /// </summary>
        private readonly List<KeyValuePair<string, object>> _parametros = new List<KeyValuePair<string, object>>();

        public DataBaseHelper() { }

        public DataBaseHelper(string url)
        {
            _url = url;
        }

        /// <summary>
        /// Read on every use, so a helper built without a URL picks up later changes to UrlBanco.
        /// </summary>
        protected string Url => string.IsNullOrEmpty(_url) ? UrlBanco : _url;

        /// <summary>Parameter added to the next command this helper runs.</summary>
        public void AddParametros(string nome, object valor)
        {
            _parametros.Add(new KeyValuePair<string, object>(nome, valor));
        }

        public void LimparParametros()
        {
            _parametros.Clear();
        }

        /// <summary>Opens a connection for cmd (when it has none) and adds the pending parameters.</summary>
        protected IDbCommand Preparar(IDbCommand cmd)
        {
            // A command that already has a connection keeps it; this is how
            // ExecuteNonQueryListaComandos makes each command use its transaction's connection.
            if (cmd.Connection == null)
                cmd.Connection = new SqlConnection(Url);
            foreach (var p in _parametros)
                cmd.AddParametros(p.Key, p.Value);
            // Cleared here, so queued parameters go only to this command; in a batch, only the
            // first command receives them.
            _parametros.Clear();
            if (cmd.Connection.State != ConnectionState.Open)
                cmd.Connection.Open();
            return cmd;
        }

        private static void Fechar(IDbCommand cmd)
        {
            // A command inside a transaction keeps its connection open; whoever set the
            // transaction has to close it.
            if (cmd.Transaction == null)
                cmd.Connection?.Close();
        }

        /// <summary>The reader closes its connection when it is closed.</summary>
        public IDataReader GetDataReader(IDbCommand cmd, bool transaction = false, CommandType? cmdType = null)
        {
            if (cmdType.HasValue) cmd.CommandType = cmdType.Value;
            // CloseConnection ties the connection to the reader, so disposing the reader is what
            // closes it.
            return Preparar(cmd).ExecuteReader(CommandBehavior.CloseConnection);
        }

        public IDataReader GetDataReader(string sql, bool transaction = false, CommandType cmdType = CommandType.Text)
        {
            return GetDataReader(DbHelper.CriarComando(sql, 120, cmdType), transaction);
        }

        public DataSet GetDataSet(IDbCommand cmd, bool transaction = false)
        {
            var ds = new DataSet();
            try
            {
                // Fill loads each result set of the command into its own table of ds.
                new SqlDataAdapter((SqlCommand)Preparar(cmd)).Fill(ds);
            }
            finally
            {
                // Runs even when Fill throws, so the connection is not left open.
                Fechar(cmd);
            }
            return ds;
        }

        public DataSet GetDataSet(string sql, bool transaction = false)
        {
            return GetDataSet(DbHelper.CriarComando(sql, 120), transaction);
        }

        public DataTable GetDataTable(IDbCommand cmd, bool transaction = false)
        {
            var ds = GetDataSet(cmd, transaction);
            // A command that returns no result set gives an empty table instead of null.
            return ds.Tables.Count > 0 ? ds.Tables[0] : new DataTable();
        }

        public DataTable GetDataTable(string sql, bool transaction = false, CommandType cmdType = CommandType.Text)
        {
            return GetDataTable(DbHelper.CriarComando(sql, 120, cmdType), transaction);
        }

        public object ExecuteScalar(IDbCommand cmd, bool transaction = false)
        {
            try
            {
                // Returns null when the query yields no rows, and DBNull.Value when the first
                // column is NULL.
                return Preparar(cmd).ExecuteScalar();
            }
            finally
            {
                Fechar(cmd);
            }
        }

        public object ExecuteScalar(string sql, bool transaction = false, CommandType cmdType = CommandType.Text)
        {
            return ExecuteScalar(DbHelper.CriarComando(sql, 120, cmdType), transaction);
        }

        /// <summary>
        /// Runs a write and returns the rows affected. Unless throwException, an error is logged
        /// and -1 returned. The replication arguments name where the write is meant to go.
        /// </summary>
        public int ExecuteNonQuery(IDbCommand cmd, eTipoReplicacao tipoReplicacao = eTipoReplicacao.Nenhum, int[] tiposReplicacao = null,
            bool throwException = false, bool lReplicate = false)
        {
            // A single write is a batch of one, so it also runs inside a transaction and follows
            // the same error rules.
            return ExecuteNonQueryListaComandos(new[] { cmd }, tipoReplicacao, tiposReplicacao, throwException, lReplicate);
        }

        public int ExecuteNonQuery(string sql, eTipoReplicacao tipoReplicacao = eTipoReplicacao.Nenhum, int[] tiposReplicacao = null,
            bool throwException = false, CommandType cmdType = CommandType.Text)
        {
            return ExecuteNonQuery(DbHelper.CriarComando(sql, 120, cmdType), tipoReplicacao, tiposReplicacao, throwException);
        }

        public int ExecuteNonQuery(StringBuilder sql, eTipoReplicacao tipoReplicacao = eTipoReplicacao.Nenhum, int[] tiposReplicacao = null,
            bool throwException = false, CommandType cmdType = CommandType.Text)
        {
            return ExecuteNonQuery(sql.ToString(), tipoReplicacao, tiposReplicacao, throwException, cmdType);
        }

        /// <summary>Runs every command in one transaction; returns the rows affected in all.</summary>
        public int ExecuteNonQueryListaComandos(IEnumerable<IDbCommand> comandos, eTipoReplicacao tipoReplicacao = eTipoReplicacao.Nenhum,
            int[] tiposReplicacao = null, bool throwException = false, bool lReplicate = false)
        {
            var lista = comandos.ToList();
            // An empty batch opens no connection and reports 0 rows.
            if (lista.Count == 0) return 0;
            using (var conexao = new SqlConnection(Url))
            {
                try
                {
                    conexao.Open();
                    // Disposing the transaction without Commit rolls back every command already
                    // run in it, so a failure anywhere leaves none of the batch applied.
                    using (var transacao = conexao.BeginTransaction())
                    {
                        var total = 0;
                        foreach (var cmd in lista)
                        {
                            cmd.Connection = conexao;
                            cmd.Transaction = transacao;
                            // Row counts are summed across commands; commands affecting 1 and 3
                            // rows return 4.
                            total += Preparar(cmd).ExecuteNonQuery();
                        }
                        transacao.Commit();
                        return total;
                    }
                }
                catch (Exception ex)
                {
                    // With throwException the original exception propagates; otherwise the caller
                    // gets -1, which no summed row count of writes produces.
                    if (throwException) throw;
                    DalviZa.Util.Log.GerarLog(ex, GetType().FullName, "ExecuteNonQuery");
                    return -1;
                }
                finally
                {
                    // The commands may be run again later, on a connection of their own.
                    lista.ForEach(c => { c.Transaction = null; c.Connection = null; });
                }
            }
        }

        /// <summary>Writes one entity as persistencia says (see DataBaseExtensoes.GerarComando).</summary>
        public int ExecuteNonQueryObjeto<T>(T obj, eTipoPersistencia persistencia = eTipoPersistencia.INSERIR,
            eTipoReplicacao tipoReplicacao = eTipoReplicacao.Nenhum, int[] tiposReplicacao = null, bool throwException = false, bool lReplicate = false)
        {
            // GerarComando builds the SQL and its parameters from the entity's attributes, and the
            // command then runs as a batch of one.
            return ExecuteNonQuery(obj.GerarComando(persistencia), tipoReplicacao, tiposReplicacao, throwException, lReplicate);
        }

        /// <summary>Writes every entity of the list in one transaction.</summary>
        public int ExecuteNonQueryLista<T>(IEnumerable<T> lista, eTipoPersistencia persistencia = eTipoPersistencia.INSERIR,
            eTipoReplicacao tipoReplicacao = eTipoReplicacao.Nenhum, int[] tiposReplicacao = null, bool throwException = false, bool lReplicate = false)
        {
            // Each entity gets its own command, so a failure in any of them rolls back the whole
            // list.
            return ExecuteNonQueryListaComandos(lista.GerarListaComandos(persistencia), tipoReplicacao, tiposReplicacao, throwException, lReplicate);
        }

        /// <summary>One T per row; columns fill the properties of the same name (or [Coluna(NOME)]).</summary>
        public List<T> GetListaObjetos<T>(IDbCommand cmd, bool transaction = false)
        {
            // Disposing the reader also closes its connection, because GetDataReader opened it
            // with CloseConnection.
            using (var dr = GetDataReader(cmd, transaction))
                return LerObjetos<T>(dr);
        }

        public List<T> GetListaObjetos<T>(string sql, bool transaction = false)
        {
            return GetListaObjetos<T>(DbHelper.CriarComando(sql, 120), transaction);
        }

        /// <summary>The first row as a T, default when there is none.</summary>
        public T GetObjeto<T>(IDbCommand cmd, bool transaction = false)
        {
            // Every row is read and converted before the first is taken; with no rows, a class T
            // gives null.
            return GetListaObjetos<T>(cmd, transaction).FirstOrDefault();
        }

        public T GetObjeto<T>(string sql, bool transaction = false)
        {
            return GetObjeto<T>(DbHelper.CriarComando(sql, 120), transaction);
        }

        /// <summary>Reads every row of dr into a T.</summary>
        public static List<T> LerObjetos<T>(IDataReader dr)
        {
            var lista = new List<T>();
            // Only writable public instance properties are candidates, and they are listed once
            // per call rather than once per row.
            var props = typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.CanWrite).ToList();
            while (dr.Read())
            {
                // Value types (nullable ones included) and string are read from column 0 alone, as
                // when a SELECT COUNT(*) fills a List<int>.
                if (typeof(T).IsValueType || typeof(T) == typeof(string))
                {
                    lista.Add((T)Converter(dr.GetValue(0), typeof(T)));
                    continue;
                }
                // T needs a public parameterless constructor.
                var obj = Activator.CreateInstance<T>();
                for (var i = 0; i < dr.FieldCount; i++)
                {
                    var nome = dr.GetName(i);
                    // Property names are matched first, ignoring case, and a [Coluna(NOME)] alias
                    // is tried only when no name matches. Columns with no match are skipped, and
                    // their properties keep their defaults.
                    var pi = props.FirstOrDefault(p => string.Equals(p.Name, nome, StringComparison.OrdinalIgnoreCase))
                             ?? props.FirstOrDefault(p => string.Equals(p.GetCustomAttributes(typeof(Coluna), true).OfType<Coluna>().FirstOrDefault()?.NOME, nome, StringComparison.OrdinalIgnoreCase));
                    if (pi != null)
                        pi.SetValue(obj, dr.GetDataReaderColumnValues(i, pi), null);
                }
                lista.Add(obj);
            }
            return lista;
        }

        /// <summary>Converts a column value to a property type; DBNull becomes the type's default.</summary>
        internal static object Converter(object valor, Type tipo)
        {
            // Conversion uses the underlying type, so an int? target is converted as int.
            var alvo = Nullable.GetUnderlyingType(tipo) ?? tipo;
            if (valor == null || valor == DBNull.Value)
                return tipo.IsValueType && Nullable.GetUnderlyingType(tipo) == null ? Activator.CreateInstance(tipo) : null;
            // A value already of the target type passes through unchanged, such as an Int32 column
            // read into an int property.
            if (alvo.IsInstanceOfType(valor)) return valor;
            // Enums are built from the numeric column value; 2 becomes the member whose value is
            // 2.
            if (alvo.IsEnum) return Enum.ToObject(alvo, Convert.ToInt64(valor));
            // Anything else goes through Convert.ChangeType, so a decimal 5.0 read into an int
            // property gives 5; a value with no conversion throws InvalidCastException.
            return Convert.ChangeType(valor, alvo);
        }
    }
}
