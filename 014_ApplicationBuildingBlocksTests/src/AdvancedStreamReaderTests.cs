using System.IO;
using AlreLor.InputOutput;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using System.Collections.Generic;
using FluentAssertions;

namespace ApplicationBuildingBlocksTests
{
    [TestClass]
    public class AdvancedStreamReaderTests
    {
        static readonly string TestFilePath1 = Path.Combine(Path.GetDirectoryName(typeof(AdvancedStreamReaderTests).Assembly.Location), "Assets", "AdvancedStreamReaderSample.log");
        int TestLinesCount => File.ReadAllLines(TestFilePath1).Length;

        #region Test Methods



        [TestMethod]
        public void ReadLinesWithoutAdvancedOptions()
        {
            var lines = new List<string>();
            using (var fs = File.Open(TestFilePath1, FileMode.Open))
            using (var o = new AdvancedTextReader(fs))
            {
                while (!o.EndOfStream)
                {
                    var s = o.ReadLine();
                    if (s != null)
                        lines.Add(s);
                }
            }

            lines.Count.Should().Be(TestLinesCount);
            lines[0].Should().NotBeNullOrWhiteSpace();
            lines[lines.Count - 1].Should().NotBeNullOrWhiteSpace();
        }

        [TestMethod]
        public void ReadLinesWithCustomLineSeparator()
        {
            var lines = new List<string>();
            using (var fs = File.Open(TestFilePath1, FileMode.Open))
            {
                var ops = new AdvancedTextReaderOptions() { LineSeparator = "|+^" };
                using (var o = new AdvancedTextReader(fs))
                {
                    o.Options = ops;

                    while (!o.EndOfStream)
                    {
                        var s = o.ReadLine();
                        if (s != null)
                            lines.Add(s);
                    }
                }
            }

            lines.Count.Should().Be(3);
            lines[0].Should().NotBeNullOrWhiteSpace();
            lines[lines.Count - 1].Should().NotBeNullOrWhiteSpace();
        }

        [TestMethod]
        public void ReadLines_MultilineCommentsSingleLineCommentsSkipLines()
        {
            var lines = new List<string>();
            using (var fs = File.Open(TestFilePath1, FileMode.Open))
            {
                var ops = new AdvancedTextReaderOptions()
                {
                    // set all kind if comments ops
                    IgnoreEmptyLines = true,  // last lines and in the middle 
                    SkipFirstLines = 2,
                    IgnoreLastLines = 2,
                    StartOfLineComment = "REM ",
                    StartOfLineCommentCanStartWithSpaces = true,
                    StringComparisonType = System.StringComparison.CurrentCultureIgnoreCase,
                    MultilineCommentStart = @"/*",
                    MultilineCommentEnd = @"*/",
                    EndOfLineComment = @"/=",
                };

                ops.Filters.Add(new StringMatchingConfiguration() { MatchingType = StringMatchingConfiguration.MatchingCondition.MatchRegularExpression, MatchingString = @"^\#.*$" });

                using (var o = new AdvancedTextReader(fs))
                {
                    o.Options = ops;

                    while (!o.EndOfStream)
                    {
                        var s = o.ReadLine();
                        if (s != null)
                            lines.Add(s);
                    }
                }

                var linesString = string.Join("\r\n", lines);

                // assert by using FluentAssertions library
                //
                //  First Line will be the second file line if we are mapping : (SkipFirstLines variable)
                //  StartOfLineComment = "REM ",
                //  StartOfLineCommentCanStartWithSpaces = true,
                //  StringComparisonType = System.StringComparison.CurrentCultureIgnoreCase
                lines[0].Should().NotBeNullOrWhiteSpace();
                // Last Line will be the third file line from the end of the file if we are mapping : (IgnoreLastLines variable,
                //  IgnoreEmptyLines = true)
                lines[lines.Count-1].Should().NotBeNullOrWhiteSpace();
                //  EndOfLineComment = @"/=",  // this is EOL comment that should not be readed in the test filter
                lines[0].Should().NotEndWithEquivalentOf("/= this is EOL comment that should not be readed in the test filter");
                lines[0].Should().EndWith("-", " The char '-' should be the last char before EOL comment /= which should be removed while reading the file");
                lines[12].Length.Should().BeGreaterThan(14);
                // the following Multliline comment will not be read as well: (MultilineCommentStart and MultilineCommentEnd variable)
                Assert.IsTrue(linesString.IndexOf(ops.MultilineCommentStart, ops.StringComparisonType) < 0);
                Assert.IsTrue(linesString.IndexOf(ops.MultilineCommentEnd, ops.StringComparisonType) < 0);

                // this following filter should remove all of lines that start with '#' which is only one line
                //  #This is coment line that should not be readed
                lines.Count.Should().Be(TestLinesCount - 4 - 2 - 2 - 2 - 2 - 1);
            }
        }



        #endregion
    }
}
