/*
 * Exception type for data access failures; PopulateObjectProperties throws it when a command
 * returns no row.
 */
namespace AlreLor.DataClasses
{
	/// <summary>
	/// Summary description for DataAccessException.
	/// </summary>
	public class DataAccessException : System.Exception
	{

		public DataAccessException(string message) : base(message) { }
		public DataAccessException(string message, System.Exception innerException) : base(message, innerException) { }
		public DataAccessException() { }
	}
}
