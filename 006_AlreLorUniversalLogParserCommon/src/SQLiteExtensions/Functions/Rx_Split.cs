/*
 * SQLite scalar Rx_Split splits a field on a Grok-built pattern and joins the pieces back into one
 * string with a separator. The two-argument registration forwards its shorter argument array to
 * the three-argument class, where the missing separator becomes a comma.
 */
using System;
using System.Collections.Concurrent;
using System.Data.SQLite;
using System.Linq;
using System.Text.RegularExpressions;
using AlreLor.TextUtils;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions {
	/// <summary>
	/// Usage: { field } Rx_Split ( { regular_expression }, { separator})
	/// </summary>
	[SQLiteFunction(Name = "Rx_Split", Arguments = 3, FuncType = FunctionType.Scalar)]
	internal class RxSplit : SQLiteFunction {
		static Lazy<ConcurrentDictionary<string, Regex>> m_regexCache = new Lazy<ConcurrentDictionary<string, Regex>>();

		public override object Invoke(object[] args) {
			if ((args != null ? args.Length : 0) == 0)
				return null;

			string input_string = Convert.ToString(args[0]);
			if (args[0] == null || args[0] is DBNull)
				return null;

			string regEx = Convert.ToString(args[1]);
			if (args[1] == null || args[1] is DBNull)
				return null;

			// A NULL third argument converts to an empty string, so the pieces are then joined
			// with nothing between them.
			string separator = args.Length < 3 ? "," : Convert.ToString(args[2]);

			Regex rx = m_regexCache.Value.GetOrAdd(regEx, x => {
				try {
					var grok = new GrokRegExConfiguration();
					return grok.MakeRegex(x, true);
				}
				catch { }
				return null;
			});

			var arr = rx?.Split(input_string);
			if ((arr != null ? arr.Length : 0) == 0)
				return null;

			// When the built regex matches ";", "x;y" becomes "x,y" with the default separator.
			// Text captured by groups in the pattern is also included among the pieces.
			return string.Join(separator, arr);
		}
	}

	/// <summary>
	/// Usage: { field } Rx_Split ( { regular_expression })
	/// </summary>
	[SQLiteFunction(Name = "Rx_Split", Arguments = 2, FuncType = FunctionType.Scalar)]
	internal class RxSplit2Arg : RxSplit {
		public override object Invoke(object[] args) {
			return base.Invoke(args);
		}
	}
}
