/*
 * Maps each DataProviderType value to the connection, command, data adapter and parameter Type
 * objects of the matching ADO.NET provider (SqlClient, OleDb or Odbc); the constructor chooses the
 * set once through Set, and the four properties cannot be changed from outside afterwards.
 */
using System;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Data.SqlClient;

namespace AlreLor.DataClasses
{
    public enum DataProviderType
    {
        SqlServer,
        OleDb,
        Odbc
    }

    /// <summary>The ADO.NET types of one data provider, as DataProviderFactory creates them.</summary>
    public class DataProviderTypeFactory
    {
        public DataProviderTypeFactory(DataProviderType providerType)
        {
            switch (providerType)
            {
                case DataProviderType.SqlServer:
                    Set(typeof(SqlConnection), typeof(SqlCommand), typeof(SqlDataAdapter), typeof(SqlParameter)); break;
                case DataProviderType.OleDb:
                    Set(typeof(OleDbConnection), typeof(OleDbCommand), typeof(OleDbDataAdapter), typeof(OleDbParameter)); break;
                case DataProviderType.Odbc:
                    Set(typeof(OdbcConnection), typeof(OdbcCommand), typeof(OdbcDataAdapter), typeof(OdbcParameter)); break;
                // A value outside the three members, such as an int cast to the enum, throws here
                // rather than leaving all four types null.
                default: throw new ArgumentOutOfRangeException(nameof(providerType));
            }
        }

        /// <summary>
        /// Assigns all four types in one call, so each case sets a complete set from a single
        /// provider.
        /// </summary>
        private void Set(Type connection, Type command, Type adapter, Type parameter)
        {
            ConnectionType = connection; CommandType = command; DataAdapterType = adapter; ParameterType = parameter;
        }

        public Type ConnectionType { get; private set; }
        public Type CommandType { get; private set; }
        public Type DataAdapterType { get; private set; }
        public Type ParameterType { get; private set; }
    }
}
