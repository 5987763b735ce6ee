/*
 * SQLite scalar Rx_Replace, which replaces every match of a Grok-built pattern in the first
 * argument with the third argument. It returns NULL for a NULL input, a NULL pattern, or a pattern
 * that failed to build.
 */
using System;
using System.Collections.Concurrent;
using System.Data.SQLite;
using AlreLor.TextUtils;
using System.Text.RegularExpressions;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions
{
	/// <summary>
	/// Usage: { field } Rx_Replace { regular_expression } replace_string
	/// </summary>
	[SQLiteFunction(Name = "Rx_Replace", Arguments = 3, FuncType = FunctionType.Scalar)]
	internal class RxReplace : SQLiteFunction
	{
		static Lazy<ConcurrentDictionary<string, Regex>> m_regexCache = new Lazy<ConcurrentDictionary<string, Regex>>();

		public override object Invoke(object[] args)
		{
			if ((args?.Length ?? 0) == 0)
				return null;
			string input_string = Convert.ToString(args[0]);
			if (args[0] == null || args[0] is DBNull)
				return null;
			string regEx = Convert.ToString(args[1]);
			if (args[1] == null || args[1] is DBNull)
				return null;
			// Convert.ToString turns a NULL replacement into an empty string, so the matches are
			// then deleted.
			string replacement = Convert.ToString(args[2]);

			// The factory may run more than once when several calls first use a pattern at the
			// same time, but only one result is kept for each pattern.
			Regex rx = m_regexCache.Value.GetOrAdd(regEx, x => {
				try {
					var grok = new GrokRegExConfiguration();
					return grok.MakeRegex(x, true);
				}
				catch { }
				return null;
			});
			return rx?.Replace(input_string, replacement);
		}
	}
}
