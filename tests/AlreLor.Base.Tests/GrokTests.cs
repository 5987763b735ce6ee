using System;
using System.IO;
using AlreLor.InputOutput.ValueExtractors;
using AlreLor.TextUtils;
using Xunit;

namespace AlreLor.Base.Tests
{
    public class GrokTests : IDisposable
    {
        public void Dispose() => GrokAliasesCollection.Reset();

        [Fact]
        public void GrokPatternFromFilesBecomesRegexWithNamedGroups()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "base.grokpatterns"), "# comment\nINT [+-]?\\d+\nLEVEL (?:INFO|ERROR)\nENTRY %{LEVEL:Level}\\s%{INT:Code__INT}\n");
            GrokAliasesCollection.DefaultGrokPatternsDirectory = dir;
            GrokAliasesCollection.Reset();

            var ve = new RegExValueExtractor(new GrokRegExConfiguration { RegExPattern = "^%{ENTRY}" });
            ve.Init();
            ve.SetObject("ERROR -12 rest");
            Assert.Equal("ERROR", ve.GetValue(ve.GetFieldIndex("Level")));
            Assert.Equal(-12L, ve.GetValue(ve.GetFieldIndex("Code__INT")));
            Directory.Delete(dir, true);
        }

        [Fact]
        public void PlainPatternWorksWhenPatternDirectoryIsMissing()
        {
            GrokAliasesCollection.DefaultGrokPatternsDirectory = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            GrokAliasesCollection.Reset();

            var ve = new RegExValueExtractor(new GrokRegExConfiguration { RegExPattern = @"^(?<Level>\w+)\s" });
            ve.Init();
            ve.SetObject("ERROR rest");
            Assert.Equal("ERROR", ve.GetValue(ve.GetFieldIndex("Level")));
        }

        [Fact]
        public void CircularAliasesAreRejected()
        {
            var resolver = new GrokAliasResolver(new[]
            {
                new GrokAlias { Name = "A", RegexPattern = "%{B}", IsGrokAlias = true },
                new GrokAlias { Name = "B", RegexPattern = "%{A}", IsGrokAlias = true },
            });
            Assert.Throws<Exception>(() => resolver.ResolveToRegex("%{A}"));
        }
    }
}
