using System;
using System.Data;

namespace AlreLor.DataClasses
{
	/// <summary>
	/// Static helpers that map one reader row onto an object's properties and turn DBNull into
	/// defaults.
	/// </summary>
	public class DataAccessHelpers
	{
		public DataAccessHelpers()
		{
		}

		/// <summary>
		/// Populates the object properties for a single record.
		/// </summary>
		/// <param name="obj">Object to populate.</param>
		/// <param name="dtardr">Results to take values from.</param>
		public static void PopulateObjectProperties(object obj, IDataReader dtardr)
		{
			// Each writable public property needs a column of the same name in the record; a
			// DBNull column value is passed to the setter as null.
			foreach (System.Reflection.PropertyInfo pi in obj.GetType().GetProperties())
			{
				if (pi.CanWrite)
					pi.SetValue(obj, SafeDbObject(dtardr[pi.Name]), null);
			}
				
		}

		/// <summary>
		/// Populates the object properties.
		/// </summary>
		/// <param name="obj">Object to populate.</param>
		/// <param name="cmd">Command which will return properties to use for population.</param>
		public static void PopulateObjectProperties(object obj, System.Data.IDbCommand cmd)
		{
			// The outer finally runs even when the reader or the mapping throws, so a connection
			// opened here is always released.
			bool opened = false;
			try
			{
				//Be sure the connection is closed on error only (avoid situations where connection has been explicitly opened by user)
				if (cmd.Transaction == null && cmd.Connection.State != ConnectionState.Open)
				{
					cmd.Connection.Open();
					opened = true;
				}

				// SingleRow tells the provider only one row is wanted, and only the first row is
				// read.
				IDataReader dtardr = cmd.ExecuteReader(CommandBehavior.SingleRow);
				try
				{
					// An empty result is an error rather than leaving the object unchanged.
					if (!dtardr.Read())
						throw new DataAccessException("PopulateObjectProperties: No records found for command " + cmd.CommandText);

					PopulateObjectProperties(obj, dtardr);
				}
				finally
				{
					// The reader is closed before the outer finally closes its connection.
					if (!dtardr.IsClosed)
						dtardr.Close();

					dtardr.Dispose();
				}
			}
			finally
			{
				// Only a connection opened here is closed, so one whose command has a transaction
				// or that the caller opened is left open for the caller. Otherwise the command's
				// connection is closed and disposed even on success and cannot be reused.
				if (opened)
					if (cmd.Connection.State == ConnectionState.Open)
					{
						cmd.Connection.Close();
						cmd.Connection.Dispose();
					}
			}
		}

		#region Safe DB Methods
		/// <summary>
		/// Returns null if DBNull value exists.
		/// </summary>
		/// <param name="obj">Value to check for DBNull container.</param>
		/// <returns>Null if null value.</returns>
		public static object SafeDbObject(object obj)
			{ return (obj == System.DBNull.Value) ? null : obj; }

		/// <summary>
		/// Returns an empty string if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static string SafeDbString(object obj)
			{ return (obj == System.DBNull.Value || obj == null) ? string.Empty : (string)obj; }

		/// <summary>
		/// Returns a 0 if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static decimal SafeDbDecimal(object obj)
			{ return (obj == System.DBNull.Value || obj == null) ? Decimal.Zero : (decimal)obj; }

		/// <summary>
		/// Returns a 0 if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static Int32 SafeDbInteger(object obj)
			{ return (obj == System.DBNull.Value || obj == null) ? 0 : (Int32)obj; }

		/// <summary>
		/// Returns a 0 if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static double SafeDbDouble(object obj)
			{ return (obj == DBNull.Value || obj == null) ? 0 : (double)obj; }

		/// <summary>
		/// Returns a Guid.Empty if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static Guid SafeDbGuid(object obj)
			{ return (obj == DBNull.Value || obj == null) ? Guid.Empty : (Guid)obj; }

		/// <summary>
		/// Returns DateTime.MinValue if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static DateTime SafeDbDateTime(object obj)
			{ return (obj == DBNull.Value || obj == null) ? DateTime.MinValue : (DateTime)obj; }

		/// <summary>
		/// Returns a 0 if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static byte SafeDbByte(object obj)
			{ return (obj == DBNull.Value || obj == null) ? (byte)0 : (byte)obj; }

		/// <summary>
		/// Returns a 0 if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static short SafeDbShort(object obj)
			{ return (obj == DBNull.Value || obj == null) ? (short)0 : (short)obj; }

		/// <summary>
		/// Returns a 0 if DBNull value exists.
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public static long SafeDbLong(object obj)
			{ return (obj == DBNull.Value || obj == null) ? (long)0 : (long)obj; }
		#endregion
	}
}
