using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace DalviZa.Db
{
    /// <summary>DataBaseHelper plus the factory of commands the callers build their SQL in.</summary>
    public class DbHelper : DataBaseHelper
    {
        public DbHelper() { }

        public DbHelper(string url) : base(url) { }

        /// <summary>A SqlCommand with no connection yet; the helper that runs it opens one.</summary>
        public static DbCommand CriarComando(string sql = "", int timeOut = 120, CommandType cmdType = CommandType.Text)
        {
            return new SqlCommand(sql) { CommandTimeout = timeOut, CommandType = cmdType };
        }
    }
}
