using System.Collections.Generic;
using System.Drawing.Design;
using System.Text.RegularExpressions;


namespace AlreLor.TextUtils {
	public class GrokAliasesCollection {
		/// <summary>
		/// Lazily built from DefaultGrokPatternsDirectory on first read of Current; Reset clears it
		/// so the next read reloads the pattern files.
		/// </summary>
		private static GrokAliasesCollection m_Current = null;
		public List<GrokAlias> GrokAliases { get; set; } = null;
		public Dictionary<string, List<GrokAlias>> Categories { get; set; } = new Dictionary<string, List<GrokAlias>>();
		public GrokAliasResolver Resolver { get; set; } = null;

		/// <summary>
		/// Groups left unnamed in the pattern stay unnamed; aliases are expanded but no group names
		/// are added.
		/// </summary>
		public Regex GetRegex(string pattern) {
			return new Regex(Resolver.ResolveToRegex(pattern, false));
		}
		public Regex GetRegex(string pattern, RegexOptions options) {
			return new Regex(Resolver.ResolveToRegex(pattern, false), options);
		}

		/// <summary>
		/// Resets all pre-computed values in case you've changed files on disk
		/// </summary>
		public static void Reset() {
			m_Current = null;
		}

		public static string DefaultGrokPatternsDirectory { get; set; }

		public static GrokAliasesCollection Current {
			get {
				if (m_Current == null) {
					m_Current = GrokConfigReader.ReadPatternsFromDirectory(DefaultGrokPatternsDirectory);
					if (m_Current == null) m_Current = new GrokAliasesCollection() { GrokAliases = new List<GrokAlias>() };
					// If loading failed, GrokAliases is an empty list here, so the resolver is built
					// over no aliases.
					m_Current.Resolver = new GrokAliasResolver(m_Current.GrokAliases);
				}
				return m_Current;
			}
			set {
				m_Current = value;
				// Assigning a collection rebuilds its Resolver from its own GrokAliases, so later
				// edits to that list are not seen until the next assignment or Reset.
				m_Current.Resolver = new GrokAliasResolver(m_Current.GrokAliases);
			}
		}

	}
}
