/*
 * Expands grok placeholders of the form %{alias} or %{alias:column} into plain regex text. Alias
 * names are matched without regard to case. Expansion repeats in passes, so aliases can refer to
 * other aliases.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace AlreLor.TextUtils {
	public class GrokAliasResolver {
		/// <summary>
		/// Only entries flagged IsGrokAlias are kept. If two entries share a name, the later one
		/// replaces the earlier.
		/// </summary>
		public GrokAliasResolver(IEnumerable<GrokAlias> regexAliases) {
			_aliases = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			foreach (var col in regexAliases) if (col.IsGrokAlias) _aliases[col.Name] = col.RegexPattern;
		}
		private Dictionary<string, string> _aliases = null;
		/// <summary>
		/// With ExplicitCapture, only the named groups capture, so fieldname is group 1 and
		/// column_name is group 2.
		/// </summary>
		private Regex _regGrokAliasPatternEx = new Regex(@"%{(?<fieldname>\w+)(?::(?<column_name>\w+)){0,1}}", RegexOptions.IgnoreCase | RegexOptions.ExplicitCapture | RegexOptions.Compiled);
		

		public string ResolveToRegex(string aliasedPattern, bool bNameUnnamedGroups = false) {
			// This turns %{IP} into %{IP:IP}, so every placeholder becomes a named group.
			if (bNameUnnamedGroups)
				aliasedPattern = Regex.Replace(aliasedPattern, @"%{(?<fieldname>\w+)(?::(?<column_name>\w+)){0,1}}", match => "%{" + match.Groups[1].Value + ":" + (string.IsNullOrEmpty(match.Groups[2].Value) ? match.Groups[1].Value : match.Groups[2].Value) + "}", RegexOptions.IgnoreCase | RegexOptions.ExplicitCapture);

			// For example, with A = %{B} and B = \d+, %{A:x} becomes (?<x>%{B}) and then
			// (?<x>\d+). Unknown placeholders stay as they are. They stop the loop once nothing
			// else is replaced, and more than 100 passes throws.
			bool foundMatch = false;
			int RecursiveChecks = 0;
			do {
				foundMatch = false;
				aliasedPattern = _regGrokAliasPatternEx.Replace(aliasedPattern, match => {
					string replacementPattern = null;
					if (_aliases.TryGetValue(match.Groups[1].Value, out replacementPattern)) {
						foundMatch = true;
						// Spaces and tabs become \s, so they still match whitespace under
						// IgnorePatternWhitespace.
						replacementPattern = replacementPattern.Replace(" ", "\\s").Replace("\t", "\\s");
						if (string.IsNullOrEmpty(match.Groups[2].Value))
							return replacementPattern;
						else
							return "(?<" + match.Groups[2].Value + ">" + replacementPattern + ")";

					} else return match.Value;
				});
				Match DebugMatch = _regGrokAliasPatternEx.Match(aliasedPattern);
				foundMatch = DebugMatch.Success && foundMatch;
				RecursiveChecks++;
				if (RecursiveChecks > 100) throw new Exception("Probably circular dependency detected while replacing string placeholder (alias): " + DebugMatch.Value);
			} while (foundMatch);
			return aliasedPattern;
		}

	}

}
