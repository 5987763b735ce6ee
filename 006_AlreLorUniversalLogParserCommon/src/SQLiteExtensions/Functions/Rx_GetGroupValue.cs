/*
 * Two SQLite scalars over Grok-built patterns. Rx_Get_Group_Value returns one capture group from
 * the first match in a field, and Rx_Grok_To_RegEx returns the pattern text that a Grok string
 * expands to. Each class keeps its own static cache keyed by the input pattern; a build failure is
 * stored as null and yields NULL.
 */
using System;
using System.Collections.Concurrent;
using System.Data.SQLite;
using System.Text.RegularExpressions;
using AlreLor.TextUtils;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions {
	/// <summary>
	/// Usage: { field } Rx_Get_Group_Value { regular_expression } { groupname/index }
	/// </summary>
	[SQLiteFunction(Name = "Rx_Get_Group_Value", Arguments = 3, FuncType = FunctionType.Scalar)]
	internal class RxGetGroupValue : SQLiteFunction {
		static Lazy<ConcurrentDictionary<string, Regex>> m_regexCache = new Lazy<ConcurrentDictionary<string, Regex>>();

		public override object Invoke(object[] args) {
			if ((args?.Length ?? 0) == 0)
				return null;
			string input_string = Convert.ToString(args[0]);
			if (args[0] == null || args[0] is DBNull)
				return null;

			string regEx = Convert.ToString(args[1]);
			if (args[1] == null || args[1] is DBNull)
				return null;

			string group = Convert.ToString(args[2]);

			Regex rx = m_regexCache.Value.GetOrAdd(regEx, x => {
				try {
					var grok = new GrokRegExConfiguration();
					return grok.MakeRegex(x, true);
				}
				catch {
				}
				return null;
			});
			// Only the first match is used. If nothing matches or the group is unknown, the
			// group's Value is an empty string, not NULL.
			return rx?.Match(input_string)?.Groups[group]?.Value;
		}
	}


	/// <summary>
	/// Usage: regular_expression Rx_Grok_To_RegEx GrokString
	/// </summary>
	[SQLiteFunction(Name = "Rx_Grok_To_RegEx", Arguments = 1, FuncType = FunctionType.Scalar)]
	internal class RxGrokToRegEx : SQLiteFunction {
		static Lazy<ConcurrentDictionary<string, Regex>> m_regexCache = new Lazy<ConcurrentDictionary<string, Regex>>();

		public override object Invoke(object[] args) {
			if ((args?.Length ?? 0) == 0)
				return null;

			string regEx = Convert.ToString(args[0]);
			if (args[0] == null || args[0] is DBNull)
				return null;

			Regex rx = m_regexCache.Value.GetOrAdd(regEx, x => {
				try {
					var grok = new GrokRegExConfiguration();
					return grok.MakeRegex(x, true);
				}
				catch { }
				return null;
			});
			// Regex.ToString returns the pattern text that MakeRegex produced.
			return rx?.ToString();
		}
	}
}
