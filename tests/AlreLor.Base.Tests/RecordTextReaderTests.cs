using System.Collections.Generic;
using System.IO;
using AlreLor.InputOutput;
using AlreLor.TextUtils;
using Xunit;

namespace AlreLor.Base.Tests
{
    public class RecordTextReaderTests
    {
        private static StringMatchingConfiguration BeginsWith(string s) =>
            new StringMatchingConfiguration { MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith, MatchingString = s };

        // Reads the way the input formats do, until ReadLine gives null; the cap keeps a reader
        // that never gives null from hanging the run.
        private static List<string> ReadAll(string text, RecordTextReaderOptions options)
        {
            var records = new List<string>();
            using (var reader = new RecordTextReader(new StringReader(text), options))
            {
                string record;
                while (records.Count < 10 && (record = reader.ReadLine()) != null)
                    records.Add(record);
            }
            return records;
        }

        [Fact]
        public void EntireFileIsOneRecord_GivesOneRecordThenNull()
        {
            var options = new RecordTextReaderOptions { RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.EntireFileIsOneRecord };
            Assert.Equal(new[] { "a\nb\n" }, ReadAll("a\nb\n", options));
        }

        [Fact]
        public void FooterOnlyWithNullHeader_ClosesRecordsAtEachFooter()
        {
            var options = new RecordTextReaderOptions
            {
                RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord,
                RecordHeader = null,
                RecordFooter = BeginsWith("END"),
                LineSeparator = "|"
            };
            Assert.Equal(new[] { "a|b|END", "c|END" }, ReadAll("a\nb\nEND\nc\nEND\n", options));
        }

        [Fact]
        public void FilteredFooterRecord_DoesNotCarryIntoNextRecord()
        {
            var options = new RecordTextReaderOptions
            {
                RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord,
                RecordFooter = BeginsWith("END"),
                LineSeparator = "|",
                Filters = new List<StringMatchingConfiguration> { new StringMatchingConfiguration { MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfContains, MatchingString = "skip" } }
            };
            Assert.Equal(new[] { "keep|END" }, ReadAll("skip me\nEND\nkeep\nEND\n", options));
        }

        [Fact]
        public void Transformation_IsAppliedOnceToRecordClosedByNextHeader()
        {
            var options = new RecordTextReaderOptions
            {
                RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord,
                RecordHeader = BeginsWith(">>"),
                TransformationRegExConfiguration = new GrokRegExConfiguration { RegExPattern = "x", UseGrokAliases = false },
                TrasformationReplacementString = "xx"
            };
            Assert.Equal(new[] { ">>1 xx", ">>2 xx" }, ReadAll(">>1 x\n>>2 x\n", options));
        }

        [Fact]
        public void ReadLineAsync_Completes()
        {
            using (var reader = new RecordTextReader(new StringReader("first\nsecond\n")))
            {
                var task = reader.ReadLineAsync();
                Assert.True(task.Wait(5000));
                Assert.Equal("first", task.Result);
            }
        }
    }
}
