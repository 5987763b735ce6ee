/*
 * SQLite scalar Rx_Matches_Count, which counts how many matches a Grok-built pattern finds in the
 * first argument. It reports 0 rather than NULL for missing arguments or for a pattern that cannot
 * be built.
 */
using System;
using System.Collections.Concurrent;
using System.Data.SQLite;
using System.Text.RegularExpressions;
using AlreLor.TextUtils;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions {
	/// <summary>
	/// Usage: { field } Rx_Matches_Count { regular_expression }
	/// </summary>
	[SQLiteFunction(Name = "Rx_Matches_Count", Arguments = 2, FuncType = FunctionType.Scalar)]
	internal class RxMatchesCount : SQLiteFunction {
		/// <summary>
		/// This cache is separate from the other functions' caches. It is keyed by pattern text,
		/// and a failed build is kept as null so it is not retried.
		/// </summary>
		static Lazy<ConcurrentDictionary<string, Regex>> m_regexCache = new Lazy<ConcurrentDictionary<string, Regex>>();

		public override object Invoke(object[] args) {
			if ((args?.Length ?? 0) == 0)
				return 0;
			string input_string = Convert.ToString(args[0]);
			if (args[0] == null || args[0] is DBNull)
				return 0;

			string regEx = Convert.ToString(args[1]);
			if (args[1] == null || args[1] is DBNull)
				return 0; // possibly not all rows support this function, in this case return 0 quietly

			Regex rx = m_regexCache.Value.GetOrAdd(regEx, x => {
				try {
					var grok = new GrokRegExConfiguration();
					return grok.MakeRegex(x, true);
				}
				catch { }
				return null;
			});
			return rx?.Matches(input_string)?.Count ?? 0;
		}
	}
}
