// Stands in for MyGeneration dOOdads (BusinessEntity, SqlClientEntity, WhereParameter, AggregateParameter,
// DynamicQuery): a DataTable-backed entity with a row cursor, typed column access, stored-procedure
// loading and DataAdapter saving over SqlClient. Only the members the callers use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;

namespace MyGeneration.dOOdads
{
    public class WhereParameter
    {
        public WhereParameter(string column, IDataParameter param) { Column = column; Param = param; }
        public string Column { get; }
        public IDataParameter Param { get; }
        public object Value { get; set; }
    }

    public class AggregateParameter
    {
        public AggregateParameter(string column, IDataParameter param) { Column = column; Param = param; }
        public string Column { get; }
        public IDataParameter Param { get; }
    }

    public class DynamicQuery
    {
        public List<WhereParameter> WhereParameters { get; } = new List<WhereParameter>();
        public List<AggregateParameter> AggregateParameters { get; } = new List<AggregateParameter>();
        public void AddWhereParemeter(WhereParameter wItem) { WhereParameters.Add(wItem); }
        public void AddAggregateParameter(AggregateParameter aItem) { AggregateParameters.Add(aItem); }
        public void FlushWhereParameters() { WhereParameters.Clear(); }
        public void FlushAggregateParameters() { AggregateParameters.Clear(); }
    }

    public abstract class BusinessEntity
    {
        private DataTable _dataTable;
        private int _index;
        private string _connectionString;
        private DynamicQuery _query;

        public DataTable DataTable
        {
            get { return _dataTable; }
            set { _dataTable = value; _index = 0; }
        }
        public DataRow DataRow { get; set; }
        public DataView DefaultView => _dataTable?.DefaultView;
        public DynamicQuery Query => _query ?? (_query = new DynamicQuery());

        public string QuerySource { get; set; } = "";
        public string MappingName { get; set; } = "";
        public string SchemaStoredProcedure { get; set; } = "";
        public string ConnectionStringConfig { get; set; } = "dbConnection";
        public string ConnectionString
        {
            get { return _connectionString ?? ConfigurationManager.AppSettings[ConnectionStringConfig]; }
            set { _connectionString = value; }
        }

        public string Sort
        {
            get { return _dataTable == null ? "" : _dataTable.DefaultView.Sort; }
            set { if (_dataTable != null) { _dataTable.DefaultView.Sort = value; Rewind(); } }
        }
        public string Filter
        {
            get { return _dataTable == null ? "" : _dataTable.DefaultView.RowFilter; }
            set { if (_dataTable != null) { _dataTable.DefaultView.RowFilter = value; Rewind(); } }
        }

        // The cursor walks the table's default view, so Sort and Filter decide the order.
        public int RowCount => _dataTable == null ? 0 : _dataTable.DefaultView.Count;
        public bool EOF => _index >= RowCount;
        public void Rewind() { _index = 0; DataRow = RowCount > 0 ? _dataTable.DefaultView[0].Row : null; }
        public bool MoveNext()
        {
            _index++;
            DataRow = EOF ? null : _dataTable.DefaultView[_index].Row;
            return !EOF;
        }

        public virtual void AddNew()
        {
            if (_dataTable == null) _dataTable = new DataTable(MappingName);
            DataRow = _dataTable.NewRow();
            _dataTable.Rows.Add(DataRow);
        }
        public virtual void FlushData() { _dataTable = null; DataRow = null; _index = 0; _query = null; }
        public void AcceptChanges() { _dataTable?.AcceptChanges(); }
        public void RejectChanges() { _dataTable?.RejectChanges(); }
        public void MarkAsDeleted() { DataRow?.Delete(); DataRow = null; }

        public bool IsColumnNull(string column) => DataRow == null || DataRow.IsNull(column);
        public void SetColumnNull(string column) { DataRow[column] = DBNull.Value; }
        public object GetColumn(string column) => DataRow[column];
        public void SetColumn(string column, object value) { DataRow[column] = value ?? DBNull.Value; }

        protected Guid GetGuid(string column) => IsColumnNull(column) ? Guid.Empty : (Guid)DataRow[column];
        protected void SetGuid(string column, Guid value) { DataRow[column] = value; }
        protected string GetGuidAsString(string column) => GetGuid(column).ToString();
        protected Guid SetGuidAsString(string column, string value) => new Guid(value);
        protected int GetInteger(string column) => IsColumnNull(column) ? 0 : Convert.ToInt32(DataRow[column]);
        protected void SetInteger(string column, int value) { DataRow[column] = value; }
        protected string GetIntegerAsString(string column) => GetInteger(column).ToString();
        protected int SetIntegerAsString(string column, string value) => Convert.ToInt32(value);
        protected string GetString(string column) => IsColumnNull(column) ? "" : (string)DataRow[column];
        protected void SetString(string column, string value) { DataRow[column] = (object)value ?? DBNull.Value; }
        protected string GetStringAsString(string column) => GetString(column);
        protected string SetStringAsString(string column, string value) => value;

        protected abstract IDbCommand GetInsertCommand();
        protected abstract IDbCommand GetUpdateCommand();
        protected abstract IDbCommand GetDeleteCommand();
        protected virtual bool LoadFromSql(string sp, ListDictionary parameters) => false;
        public virtual void Save() { }
    }

    public abstract class SqlClientEntity : BusinessEntity
    {
        // Runs the stored procedure with the given parameters and loads its rows as the entity's table.
        protected override bool LoadFromSql(string sp, ListDictionary parameters)
        {
            using (var cn = new SqlConnection(ConnectionString))
            using (var cmd = new SqlCommand(sp, cn) { CommandType = CommandType.StoredProcedure })
            {
                if (parameters != null)
                    foreach (DictionaryEntry p in parameters)
                    {
                        var parameter = (SqlParameter)p.Key;
                        cmd.Parameters.Add(new SqlParameter(parameter.ParameterName, parameter.SqlDbType, parameter.Size) { Value = p.Value ?? DBNull.Value });
                    }
                var dt = new DataTable(MappingName);
                new SqlDataAdapter(cmd).Fill(dt);
                DataTable = dt;
                Rewind();
                return dt.Rows.Count > 0;
            }
        }

        // Sends the table's inserted, changed and deleted rows through the entity's insert, update and
        // delete commands in one transaction.
        public override void Save()
        {
            if (DataTable == null) return;
            using (var cn = new SqlConnection(ConnectionString))
            {
                cn.Open();
                using (var tx = cn.BeginTransaction())
                {
                    var da = new SqlDataAdapter
                    {
                        InsertCommand = (SqlCommand)GetInsertCommand(),
                        UpdateCommand = (SqlCommand)GetUpdateCommand(),
                        DeleteCommand = (SqlCommand)GetDeleteCommand()
                    };
                    foreach (var c in new[] { da.InsertCommand, da.UpdateCommand, da.DeleteCommand }) { c.Connection = cn; c.Transaction = tx; }
                    da.Update(DataTable);
                    tx.Commit();
                }
            }
            DataTable.AcceptChanges();
        }
    }
}
