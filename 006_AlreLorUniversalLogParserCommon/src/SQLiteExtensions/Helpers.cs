/*
 * Argument readers shared by the SQLite functions, and routines that register SQLiteFunction
 * subclasses on a connection using the name and argument count from their SQLiteFunction
 * attribute.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Data.SQLite;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions
{
    public static class Helpers
    {
        /// <summary>
        /// A null array or an out-of-range index returns null, which is how the shorter overloads
        /// detect a missing argument. DBNull becomes an empty string, not null.
        /// </summary>
        public static string GetStringArgument(object[] args, int index)
        {
            if (null == args || false == (index >= 0 && index < args.Length))
                return null;

            return Convert.ToString(args[index]);
        }

        /// <summary>
        /// Unlike the string reader, conversion failures throw: DBNull and non-numeric text raise
        /// an exception that the caller must catch.
        /// </summary>
        public static int? GetIntegerArgument(object[] args, int index)
        {
            if (null == args || false == (index >= 0 && index < args.Length))
                return null;

            return Convert.ToInt32(args[index]);
        }

        public static DateTime? GetDateTimeArgument(object[] args, int index)
        {
            if (null == args || false == (index >= 0 && index < args.Length))
                return null;

            return Convert.ToDateTime(args[index]);
        }


        /// <summary>
        /// Binds the given instance under its first SQLiteFunction attribute. A type without the
        /// attribute raises InvalidOperationException before anything is bound.
        /// </summary>
        public static void BindFunction(SQLiteConnection connection, SQLiteFunction function)
        {
            var attributes = from a in function.GetType().GetCustomAttributes(typeof(SQLiteFunctionAttribute), true).Cast<SQLiteFunctionAttribute>()
                             select a;

            SQLiteFunctionAttribute[] functionAttributes = attributes.ToArray<SQLiteFunctionAttribute>();
            if (functionAttributes.Length == 0)
            {
                throw new InvalidOperationException("SQLiteFunction doesn't have SQLiteFunctionAttribute");
            }

            connection.BindFunction(functionAttributes[0], function);
        }

        /// <summary>
        /// Binds every attributed type found in loaded assemblies whose full name starts with
        /// alrelor.portablelogparsercommon, compared in lower case. Only assemblies already loaded
        /// into the AppDomain are scanned.
        /// </summary>
        public static void BindAllFunction(SQLiteConnection connection)
        {
            foreach (var currentAssembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (false == currentAssembly.FullName.ToLower().StartsWith("alrelor.portablelogparsercommon"))
                    continue;

                foreach (Type currentType in currentAssembly.GetTypes())
                {
                    SQLiteFunctionAttribute[] functionAttributes = currentType.GetCustomAttributes(typeof(SQLiteFunctionAttribute), true).Cast<SQLiteFunctionAttribute>().ToArray() ;
                    if (functionAttributes.Length == 0)
                    {
                        continue;
                    }

                    // Each attributed class, including the overload subclasses, gets its own new
                    // instance. Activator.CreateInstance needs a parameterless constructor on the
                    // class.
                    SQLiteFunction function = (SQLiteFunction) Activator.CreateInstance(currentType);
                    connection.BindFunction(functionAttributes[0], function);
                }
            }
        }

    }
}
