/*
 * Exposes TextHelpers.MaskSensitiveInformation to SQLite under one name, taking one or two
 * arguments. The one-argument class forwards to the two-argument logic.
 */
using System.Data.SQLite;
using AlreLor.TextUtils;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions
{
	/// <summary>
	/// MASK_SENSITIVE_INFORMATION( input_string, mask )
	/// </summary>
	[SQLiteFunction(Name = "MASK_SENSITIVE_INFORMATION", Arguments = 2, FuncType = FunctionType.Scalar)]
	internal class MASK_SENSITIVE_INFORMATION : SQLiteFunction
	{
		public override object Invoke(object[] args)
		{
			try
			{
				if ((args?.Length ?? 0) == 0)
					return null;

				string s = Helpers.GetStringArgument(args, 0);
				// Null or whitespace-only input is returned as it is, without masking.
				if (string.IsNullOrWhiteSpace(s))
					return s;
				string mask = Helpers.GetStringArgument(args, 1);
				// A missing or blank mask falls back to the fixed removal message.
				if (string.IsNullOrWhiteSpace(mask))
					return TextHelpers.MaskSensitiveInformation(s, "**** THE LINE IS REMOVED. MAY CONTAIN SENSITIVE INFORMATION ****");
				return TextHelpers.MaskSensitiveInformation(s, mask);
			}
			catch { }
			return null;
		}
	}

	/// <summary>
	/// MASK_SENSITIVE_INFORMATION( input_string )
	/// </summary>
	[SQLiteFunction(Name = "MASK_SENSITIVE_INFORMATION", Arguments = 1, FuncType = FunctionType.Scalar)]
	internal class MASK_SENSITIVE_INFORMATION2 : MASK_SENSITIVE_INFORMATION
	{
		public override object Invoke(object[] args)
		{
			return base.Invoke(args);
		}
	}
}
