/*
 * Implements the SQLite scalar EXTRACT_PREFIX, which returns the text before a chosen separator
 * occurrence, counted from zero. A single forward scan finds separator matches that never overlap.
 * A non-negative index returns during the scan, and a negative one is resolved afterwards from the
 * recorded positions.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;

namespace AlreLor.UniversalLogParser.Common.SQLiteExtensions.Functions {
	/// <summary>
	/// EXTRACT_PREFIX( input_string, index, optional_matching_string )
	/// </summary>
	[SQLiteFunction(Name = "EXTRACT_PREFIX", Arguments = 3, FuncType = FunctionType.Scalar)]
	public class EXTRACT_PREFIX : SQLiteFunction {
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

				// A single-character separator is already matched by the first-character test, so
				// only longer ones need the ordinal comparison.
				if (!(matching_string_len == 1 || string.CompareOrdinal(input_string, pos, matching_string, 0, matching_string_len) == 0))
					continue;

				// For "a,b,c", index 1 stops at the second comma and returns "a,b". A leading
				// separator gives an empty prefix, which becomes NULL.
				if (idx >= 0 && idx == cntMatching) {
					string s = input_string.Substring(0, pos);
					return (string.IsNullOrEmpty(s)) ? null : s;
				}

				cntMatching++;
				listSincePos.Add(pos + matching_string_len);
				pos += matching_string_len - 1;
			}

			if (cntMatching == 0)
				return input_string;

			// Negative indexes count from the end. For "a,b,c", -2 maps to 1 and gives "a,b",
			// while -1 maps to 2, past the last separator, so the whole input is returned.
			int idx1 = idx < 0 ? cntMatching + idx + 1 : idx;
			if (idx1 < 0)
				return null;


			if (idx1 >= cntMatching)
				return input_string;
			int posFound = listSincePos[idx1 + 1];
			int posStart = posFound - matching_string_len;
			if (posStart == 0)
				return null;
			string outString = input_string.Substring(0, posStart);
			return string.IsNullOrEmpty(outString) ? null : outString;
		}
	}
}
