/*
 * SQLite scalar registered as both GROK and Rx_Is_Match. It reports whether the first argument
 * matches a pattern built by GrokRegExConfiguration, and gives NULL when either argument is NULL.
 */
using System;
using System.Collections.Concurrent;
using System.Data.SQLite;
using System.Text.RegularExpressions;
using AlreLor.TextUtils;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions {
	/// <summary>
	/// Usage: { field } Rx_Is_Match { regular_expression }
	/// </summary>
	[SQLiteFunction(Name = "GROK", Arguments = 2, FuncType = FunctionType.Scalar)]
	[SQLiteFunction(Name = "Rx_Is_Match", Arguments = 2, FuncType = FunctionType.Scalar)]
	internal class RxIsMatch : SQLiteFunction {
		/// <summary>
		/// Process-wide cache of built regexes, keyed by pattern text and shared by every call of
		/// this class. A pattern that fails to build is stored as null, so it is never retried and
		/// always yields NULL.
		/// </summary>
		static Lazy<ConcurrentDictionary<string, Regex>> m_regexCache = new Lazy<ConcurrentDictionary<string, Regex>>();

		public override object Invoke(object[] args) {
			if ((args?.Length ?? 0) == 0)
				return null;
			string input_string = Convert.ToString(args[0]);
			if (args[0] == null || args[0] is DBNull)
				return null;

			string regEx = Convert.ToString(args[1]);
			if (args[1] == null || args[1] is DBNull)
				return null; // possibly not all rows support this function, in this case return null quietly

			Regex rx = m_regexCache.Value.GetOrAdd(regEx, x => {
				try {
					var grok = new GrokRegExConfiguration();
					return grok.MakeRegex(x, true);
				}
				catch { }
				return null;
			});
			return rx?.IsMatch(input_string);
		}
	}
}
