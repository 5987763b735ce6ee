/*
 * Builds a GrokAliasesCollection from every *.regexpatterns file and then every *.grokpatterns
 * file in a folder. Each line becomes a GrokAlias whose IsGrokAlias flag marks the file type. All
 * aliases go into one list, and each file's aliases are also grouped under its name without the
 * extension.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace AlreLor.TextUtils {
	public static class GrokConfigReader {
		public static GrokAliasesCollection ReadPatternsFromDirectory(string dirPath) {
			try {
				// With no folder given, the application base directory is searched.
				if (string.IsNullOrEmpty(dirPath)) dirPath = AppDomain.CurrentDomain.BaseDirectory;
				GrokAliasesCollection result = new GrokAliasesCollection();
				List<GrokAlias> AllAliases = new List<GrokAlias>();
				// Each file has its own try, so one bad file doesn't stop the others. Aliases read
				// before that file failed remain in AllAliases. Errors are rethrown only when a
				// debugger is attached.
				foreach (string curFilePath in Directory.GetFiles(dirPath, "*.regexpatterns")) {
					try {
						using (FileStream fs = File.OpenRead(curFilePath)) {
							List<GrokAlias> patterns = new List<GrokAlias>();
							IEnumerable<GrokAlias> curCol = ParseStream(fs, false);
							foreach (var col in curCol) { AllAliases.Add(col); patterns.Add(col); }
							// Files are keyed by base name, so a .grokpatterns file overwrites the
							// category of a .regexpatterns file with the same name.
							result.Categories[Path.GetFileNameWithoutExtension(curFilePath)] = patterns;
						}
					} catch { if (System.Diagnostics.Debugger.IsAttached) throw; }
				}

				foreach (string curFilePath in Directory.GetFiles(dirPath, "*.grokpatterns")) {
					try {
						using (FileStream fs = File.OpenRead(curFilePath)) {
							List<GrokAlias> patterns = new List<GrokAlias>();
							IEnumerable<GrokAlias> curCol = ParseStream(fs, true);
							foreach (var col in curCol) { AllAliases.Add(col); patterns.Add(col); }
							result.Categories[Path.GetFileNameWithoutExtension(curFilePath)] = patterns;
						}
					} catch { if (System.Diagnostics.Debugger.IsAttached) throw; }
				}

				result.GrokAliases = AllAliases;
				return result;
			} catch {
				if (System.Diagnostics.Debugger.IsAttached) throw;
			}
			return null;
		}


		/// <summary>
		/// Enumerable function to read lines from the *.regexpatterns and *.grokpatterns files
		/// </summary>
		/// <param name="stream">Handler for a file stream read</param>
		/// <returns></returns>
		static IEnumerable<GrokAlias> ParseStream(Stream stream, bool IsGrokAliasesFile) {
			// Disposing the reader also closes the stream. Because this method is an iterator, the
			// stream must be read fully before the caller disposes it.
			using (var reader = new StreamReader(stream)) {
				while (!reader.EndOfStream) {
					var line = reader.ReadLine();
					if (line == null) continue;
					var spaceIndex = line.IndexOf(' ');
					// This skips lines with no space and lines that start with a space. Comment
					// lines are skipped next.
					if (spaceIndex <= 0) continue;
					if (line.StartsWith(@"#")) continue;
					// The name runs up to the first space. The pattern is everything after that
					// space.
					var name = line.Substring(0, spaceIndex);
					var pattern = line.Substring(spaceIndex + 1).Replace(" ", " ");
					yield return new GrokAlias() { Name = name, RegexPattern = pattern, IsGrokAlias = IsGrokAliasesFile };
				}
			}
		}
		public static IEnumerable<GrokAlias> ParseConfigFile(string filename, bool IsGrokAliasesFile) {
			// ToList is called inside the using so the whole file is read before the stream
			// closes.
			using (var fs = File.OpenRead(filename))
				return ParseStream(fs, IsGrokAliasesFile).ToList();
		}
	}
}
