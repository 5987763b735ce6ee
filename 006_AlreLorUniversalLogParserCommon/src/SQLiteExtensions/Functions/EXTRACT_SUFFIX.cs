/*
 * Implements the SQLite scalar EXTRACT_SUFFIX, which returns the text after the n-th separator
 * occurrence (a comma by default); index 0 means the whole input. It uses the same non-overlapping
 * scan as the prefix function. listSincePos records where each segment starts, so negative indexes
 * can be resolved after the scan.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions
{
	/// <summary>
	/// EXTRACT_SUFFIX( input_string, index, optional_matching_string )
	/// </summary>
	[SQLiteFunction(Name = "EXTRACT_SUFFIX", Arguments = -1, FuncType = FunctionType.Scalar)]
	public class EXTRACT_SUFFIX : SQLiteFunction
	{
		public override object Invoke(object[] args)
		{
			if ((args?.Length ?? 0) == 0)
				return null;

			string input_string = Convert.ToString(args[0]);
			if (string.IsNullOrEmpty(input_string))
				return null;

			if (Convert.IsDBNull(args[1]))
				return null;
			int idx = Convert.ToInt32(args[1]);
			if (idx == 0)
				return input_string;

			string matching_string = (args.Length < 3 || Convert.IsDBNull(args[2])) ? "," : Convert.ToString(args[2]);
			if (string.IsNullOrEmpty(matching_string))
				return input_string;

			int cntMatching = 0;
			int matching_string_len = matching_string.Length;
			List<int> listSincePos = new List<int>();
			listSincePos.Add(0);

			for (int pos = 0; pos < input_string.Length; pos++) {
				if (input_string[pos] != matching_string[0])
					continue;

				if (matching_string_len > input_string.Length - pos)
					continue;

				if (!(matching_string_len == 1 || string.CompareOrdinal(input_string, pos, matching_string, 0, matching_string_len) == 0))
					continue;

				// For "a,b,c", index 1 reaches this point at the second comma and returns the text
				// from position 2, which is "b,c".
				if (idx >= 0 && idx == cntMatching) {
					string s = input_string.Substring(listSincePos[cntMatching]);
					return (string.IsNullOrEmpty(s)) ? null : s;
				}

				cntMatching++;
				listSincePos.Add(pos + matching_string_len);
				pos += matching_string_len - 1;
			}

			if (cntMatching == 0 && idx > 0)
				return null;

			// "a,b,c" has two separators. Here -1 maps to 2 and gives "c", and -2 maps to 1 and
			// gives "b,c". At -3 and lower the start is position 0 or below, so the whole input is
			// returned; indexes beyond the count return NULL.
			int idx1 = idx < 0 ? cntMatching + idx + 1 : idx;
			if (idx1 < 0)
				return input_string;

			if (idx1 > cntMatching)
				return null;

			int posStart = listSincePos[idx1];
			if (posStart == 0)
				return input_string;

			string outString = input_string.Substring(posStart);
			return string.IsNullOrEmpty(outString) ? null : outString;
		}
	}
}
