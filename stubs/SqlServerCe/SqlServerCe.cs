// Stands in for System.Data.SqlServerCe (the SQL Server Compact 4.0 ADO.NET provider). Plain: the
// connection string builder works; the engine is not present here, so opening a connection fails.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeConnectionStringBuilder : DbConnectionStringBuilder
    {
        public SqlCeConnectionStringBuilder(string connectionString) { ConnectionString = connectionString ?? ""; }
        public string DataSource { get { return Get("Data Source"); } set { this["Data Source"] = value; } }
        public string Password { get { return Get("Password"); } set { this["Password"] = value; } }
        private string Get(string key) { object v; return TryGetValue(key, out v) ? Convert.ToString(v) : ""; }
    }

    public sealed class SqlCeError { public string Message { get; set; } }

    public sealed class SqlCeInfoMessageEventArgs : EventArgs { public List<SqlCeError> Errors { get; } = new List<SqlCeError>(); }

    public delegate void SqlCeInfoMessageEventHandler(object sender, SqlCeInfoMessageEventArgs e);

    public abstract class SqlCeDataReader : DbDataReader { }

    public sealed class SqlCeConnection : DbConnection
    {
        private ConnectionState _state = ConnectionState.Closed;
        public SqlCeConnection(string connectionString) { ConnectionString = connectionString; }
        public event SqlCeInfoMessageEventHandler InfoMessage;
        public override string ConnectionString { get; set; }
        public override string Database => "";
        public override string DataSource => new SqlCeConnectionStringBuilder(ConnectionString).DataSource;
        public override string ServerVersion => "";
        public override ConnectionState State => _state;
        public override void ChangeDatabase(string databaseName) { }
        public override void Close() { _state = ConnectionState.Closed; }
        public override void Open()
        {
            // Always throws here; the real SqlCeConnection opens the database file named by Data
            // Source and sets State to Open.
            throw new PlatformNotSupportedException("The SQL Server Compact engine is not available on this machine.");
        }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { throw new InvalidOperationException("The connection is not open."); }
        protected override DbCommand CreateDbCommand() => new SqlCeCommand { Connection = this };
    }

    public sealed class SqlCeCommand : DbCommand
    {
        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        protected override DbConnection DbConnection { get; set; }
        /// <summary>
        /// Null here, so Parameters gives null, unlike the real SqlCeCommand, which returns an
        /// empty parameter collection.
        /// </summary>
        protected override DbParameterCollection DbParameterCollection => null;
        protected override DbTransaction DbTransaction { get; set; }
        public override void Cancel() { }
        public override int ExecuteNonQuery() { DbConnection.Open(); return 0; }
        public override object ExecuteScalar() { DbConnection.Open(); return null; }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() { throw new NotSupportedException(); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { DbConnection.Open(); return null; }
    }
}
