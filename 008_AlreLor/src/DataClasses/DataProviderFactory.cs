/*
 * Creates ADO.NET connections, commands, data adapters and parameters for one provider chosen at
 * construction. Each Create method reads the matching concrete type from the held type provider
 * and builds it with Activator.CreateInstance. The argument array selects the constructor, so that
 * type needs a public constructor taking those arguments in that order; otherwise Activator throws
 * MissingMethodException. Parameter overloads that take a DbType build an empty parameter first,
 * then set its properties.
 */
using System;
using System.Data;

namespace AlreLor.DataClasses
{
	public class DataProviderFactory
	{

		/// <summary>
		/// Every Create method reads its type from this field. The private constructor leaves it
		/// null, and so does passing null to the second public constructor; any Create call then
		/// throws NullReferenceException.
		/// </summary>
		private DataProviderTypeFactory _typeProvider = null;

		// Private constructor to prevent creating completely weak instance
		private DataProviderFactory() { }

		/// <summary>
		/// Instantiates a new DataProviderFactory object initialized for a specified data provider target.
		/// </summary>
		/// <param name="providerType"></param>
		public DataProviderFactory(DataProviderType providerType) { _typeProvider = new DataProviderTypeFactory(providerType); }
		/// <summary>
		/// Shares an existing type provider instead of building one from a provider type value.
		/// </summary>
		public DataProviderFactory(DataProviderTypeFactory typeProvider) { _typeProvider = typeProvider; }

		/// <summary>
		/// Needs a public parameterless constructor; the connection string stays unset for the
		/// caller to assign before opening.
		/// </summary>
		public IDbConnection CreateConnection()
		{
			// Create a connection of the default type.
			return (IDbConnection)Activator.CreateInstance(_typeProvider.ConnectionType);
		}

		/// <summary>
		/// The one-string argument array selects the constructor that takes a connection string.
		/// </summary>
		public IDbConnection CreateConnection(string connectionString)
		{
			IDbConnection connection = null;
			object [] args = new object[]{connectionString};
			connection = (IDbConnection)Activator.CreateInstance(_typeProvider.ConnectionType, args);

			return connection;
		}

		public IDbCommand CreateCommand()
		{
			IDbCommand dbCommand=null;
			dbCommand = (IDbCommand)Activator.CreateInstance(_typeProvider.CommandType);
			return dbCommand;
		}

		public IDbCommand CreateCommand(string cmdText)
		{
			IDbCommand dbCommand=null;
			object[] args = new object[]{cmdText};
			dbCommand = (IDbCommand)Activator.CreateInstance(_typeProvider.CommandType,args);
			return dbCommand;
		}

		/// <summary>
		/// Constructor matching uses runtime argument types, so the connection should be this
		/// provider's own connection class.
		/// </summary>
		public IDbCommand CreateCommand(string cmdText, IDbConnection connection)
		{
			IDbCommand dbCommand=null;
			object[] args = new object[]{cmdText, connection};
			dbCommand = (IDbCommand)Activator.CreateInstance(_typeProvider.CommandType,args);
			return dbCommand;
		}

		/// <summary>
		/// Argument order (text, connection, transaction) must match the command type's
		/// three-argument constructor.
		/// </summary>
		public IDbCommand CreateCommand(string cmdText, IDbConnection connection, IDbTransaction transaction)
		{
			IDbCommand dbCommand=null;
			object[] args = new object[]{cmdText, connection, transaction};
			dbCommand = (IDbCommand)Activator.CreateInstance(_typeProvider.CommandType,args);
			return dbCommand;
		}

		public IDbDataAdapter CreateDataAdapter()
		{
			IDbDataAdapter dbDataAdapter=null;
			dbDataAdapter = (IDbDataAdapter)Activator.CreateInstance(_typeProvider.DataAdapterType);
			return dbDataAdapter;
		}

		public IDbDataAdapter CreateDataAdapter(IDbCommand selectCommand)
		{
			IDbDataAdapter dbDataAdapter=null;
			object[] args = new object[]{selectCommand};
			dbDataAdapter = (IDbDataAdapter)Activator.CreateInstance(_typeProvider.DataAdapterType,args);
			return dbDataAdapter;
		}

		/// <summary>
		/// Matches the adapter constructor that takes two strings, command text then connection
		/// string.
		/// </summary>
		public IDbDataAdapter CreateDataAdapter(string selectCommandText, string selectConnectionString)
		{
			IDbDataAdapter dbDataAdapter=null;
			object[] args = new object[]{selectCommandText, selectConnectionString};
			dbDataAdapter = (IDbDataAdapter)Activator.CreateInstance(_typeProvider.DataAdapterType,args);
			return dbDataAdapter;
		}

		public IDbDataAdapter CreateDataAdapter(string selectCommandText, IDbConnection connection)
		{
			IDbDataAdapter dbDataAdapter=null;
			object[] args = new object[]{selectCommandText, connection};
			dbDataAdapter = (IDbDataAdapter)Activator.CreateInstance(_typeProvider.DataAdapterType,args);
			return dbDataAdapter;
		}

		public IDbDataParameter CreateParameter()
		{
			IDbDataParameter parm=null;
			parm = (IDbDataParameter)Activator.CreateInstance(_typeProvider.ParameterType);
			return parm;
		}

		/// <summary>
		/// Matches a (string, object) constructor, so the parameter's type is left for the provider
		/// to work out from the value.
		/// </summary>
		public IDbDataParameter CreateParameter(string parameterName, object value)
		{
			IDbDataParameter parm=null;
			object[] args = new object[]{parameterName, value};
			parm = (IDbDataParameter)Activator.CreateInstance(_typeProvider.ParameterType,args);
			return parm;
		}
		/// <summary>
		/// Builds through the parameterless overload, then assigns name and type; the null check
		/// only skips those assignments.
		/// </summary>
		public IDbDataParameter CreateParameter(string parameterName, System.Data.DbType dataType)
		{
			IDbDataParameter parm=CreateParameter();

			if (parm != null)
			{
				parm.ParameterName = parameterName;
				parm.DbType = dataType;
			}

			return parm;
		}

		/// <summary>
		/// Size limits the value's length, e.g. 50 for a string column of up to 50 characters.
		/// </summary>
		public IDbDataParameter CreateParameter(string parameterName, System.Data.DbType dataType, int size)
		{
			IDbDataParameter parm=CreateParameter();

			if (parm !=null)
			{
				parm.ParameterName = parameterName;
				parm.DbType = dataType;
				parm.Size = size;
			}

			return parm;
		}

		/// <summary>
		/// SourceColumn names the DataTable column a data adapter reads this parameter's value from
		/// during updates.
		/// </summary>
		public IDbDataParameter CreateParameter(string parameterName, System.Data.DbType dataType, int size, string sourceColumn)
		{
			IDbDataParameter parm=CreateParameter();

			if (parm != null)
			{
				parm.ParameterName = parameterName;
				parm.DbType = dataType;
				parm.Size = size;
				parm.SourceColumn = sourceColumn;
			}

			return parm;
		}
	}
}
