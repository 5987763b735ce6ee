/*
 * Runs the record, multi-file and stream-factory readers against sample files in an Assets folder
 * next to the test assembly. Each test builds a reader, either directly or through a factory, and
 * reads it until it signals the end: null from ReadLine or a negative value from Read. It keeps
 * each result, then checks the count against a known number or the reader's own counter, and
 * checks for marker text in the joined output. The four RecordTextReader tests read the same
 * sample file and change only the options, so their different expected results show what the
 * header and footer settings do.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using System.IO;
using AlreLor.InputOutput;
using FluentAssertions;

namespace ApplicationBuildingBlocksTests
{
    [TestClass]
    public class InputOutputTest
    {
        private const string testCategory = "AlreLor.InputOutput tests";
        /// <summary>
        /// The path is built from the assembly's location, not the working directory, so the
        /// samples are found wherever the test runner starts.
        /// </summary>
        private static readonly string testfolderpath = Path.Combine(Path.GetDirectoryName(typeof(InputOutputTest).Assembly.Location), "Assets") + "/";

        #region RecordTextReader tests

        [TestMethod]
        [TestCategory(testCategory)]
        public void RecordTextReader_WithJustRecordStart()
        {
            // Only a header is set and the header line is left out. The expected count equals
            // CurrentRecordNumber, so each ReadLine call returns one whole record rather than one
            // physical line.
            var reader = new RecordTextReader(StreamFactory.GetStream(Path.Combine(testfolderpath, "MultiRecordSample.log")),
                new RecordTextReaderOptions()
                {
                    RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord,
                    RecordHeader = new StringMatchingConfiguration()
                    {
                        MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith,
                        MatchingString = ">>RECORD START"
                    },
                    IncludeRecordHeaderLine = false,
                    IncludeRecordFooterLine = false
                });
            var linesReaded = 0;
            string line;
            var lastLine = "";
            var lines = new List<string>();
            // The assignment inside the condition ends the loop on the first null, which is how
            // the reader reports that no records are left.
            while ((line = reader.ReadLine()) != null)
            {
                linesReaded++;
                lastLine = line;
                lines.Add(line);
            }

            // Joining every record into one string lets each Contains check below search all of
            // the output at once.
            var linesString = string.Join("\r\n", lines);

            // Four records are expected, one for each header match in the sample.
            linesReaded.Should().Be(4);
            lastLine.Should().NotBeNullOrWhiteSpace();
            // With no footer set, the last record runs on to the end of the file, so its text ends
            // with the file's final words.
            lastLine.Should().EndWith("the end of file. should not be included if the record is with RECORD STRAT/END");
            ((long)linesReaded).Should().Be(reader.CurrentRecordNumber);
            // The header text is gone because IncludeRecordHeaderLine is false. The footer marker
            // is still there because, with no footer set, it is plain content.
            Assert.IsFalse(linesString.Contains(@">>RECORD START"));
            Assert.IsTrue(linesString.Contains(@"<<RECORD END"));
            Assert.IsTrue(linesString.Contains(@"LINE 1--"));
            Assert.IsTrue(linesString.Contains(@"LINE 2--"));

        }

        [TestMethod]
        [TestCategory(testCategory)]
        public void RecordTextReader_WithDefaultRecordOption()
        {
            var filePath = Path.Combine(testfolderpath, "MultiRecordSample.log");
            var linesInTheFile = File.ReadAllLines(filePath).Length;
            // Empty options keep the defaults. The count check below requires the defaults to give
            // one result per physical line, the same number File.ReadAllLines returns.
            using (var reader = new RecordTextReader(StreamFactory.GetStream(filePath), new RecordTextReaderOptions() { }))
            {
                var linesReaded = 0;
                string line;
                var lastLine = "";
                var lines = new List<string>();
                while ((line = reader.ReadLine()) != null)
                {
                    linesReaded++;
                    lastLine = line;
                    lines.Add(line);
                }

                var linesString = string.Join("\r\n", lines);

                // This equality with the file's line count is what shows the default mode does no
                // grouping of lines.
                linesReaded.Should().Be(linesInTheFile);
                lastLine.Should().NotBeNullOrWhiteSpace();
                linesReaded.Should().Equals(reader.CurrentRecordNumber);
                Assert.IsTrue(linesString.Contains(@">>RECORD START"));
                Assert.IsTrue(linesString.Contains(@"<<RECORD END"));
                Assert.IsTrue(linesString.Contains(@"LINE 1--"));
                Assert.IsTrue(linesString.Contains(@"LINE 2--"));
            }
        }

        [TestMethod]
        [TestCategory(testCategory)]
        public void RecordTextReader_WithRecordHeaderAndFooter()
        {
            // Both markers are set and both marker lines are kept, so each record starts at a
            // header line and ends at its footer line.
            using (var reader = new RecordTextReader(StreamFactory.GetStream(Path.Combine(testfolderpath, "MultiRecordSample.log")),
                new RecordTextReaderOptions()
                {
                    RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord,
                    RecordHeader = new StringMatchingConfiguration()
                    {
                        MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith,
                        MatchingString = ">>RECORD START"
                    },
                    RecordFooter = new StringMatchingConfiguration()
                    {
                        MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith,
                        MatchingString = "<<RECORD END"
                    },
                    IncludeRecordHeaderLine = true,
                    IncludeRecordFooterLine = true
                }))
            {
                var linesReaded = 0;
                string line;
                var lastLine = "";
                var lines = new List<string>();
                while ((line = reader.ReadLine()) != null)
                {
                    linesReaded++;
                    lastLine = line;
                    lines.Add(line);
                }

                var linesString = string.Join("\r\n", lines);

                linesReaded.Should().Be(4);
                lastLine.Should().NotBeNullOrWhiteSpace();
                // The last record ends with its footer line, not with text further down the file.
                lastLine.Should().EndWith("<<RECORD END");
                ((long)linesReaded).Should().Be(reader.CurrentRecordNumber);
                Assert.IsTrue(linesString.Contains(@">>RECORD START"));
                Assert.IsTrue(linesString.Contains(@"<<RECORD END"));
                Assert.IsFalse(linesString.Contains(@"LINE 1--"));
                Assert.IsFalse(linesString.Contains(@"LINE 2--"));
            }
        }

        [TestMethod]
        [TestCategory(testCategory)]
        public void RecordTextReader_WithJustRecordFooter()
        {
            // Only a footer is set, so each record ends at a footer line and its start is worked
            // out without a header pattern.
            using (var reader = new RecordTextReader(StreamFactory.GetStream(Path.Combine(testfolderpath, "MultiRecordSample.log")),
                new RecordTextReaderOptions()
                {
                    RecordType = RecordTextReaderOptions.RecordTextReaderTypeEnum.MultiLineRecord,
                    RecordFooter = new StringMatchingConfiguration()
                    {
                        MatchingType = StringMatchingConfiguration.MatchingCondition.MatchIfBeginsWith,
                        MatchingString = "<<RECORD END"
                    },
                    IncludeRecordHeaderLine = true,
                    IncludeRecordFooterLine = true
                }))
            {
                var linesReaded = 0;
                string line;
                var lastLine = "";
                var lines = new List<string>();
                while ((line = reader.ReadLine()) != null)
                {
                    linesReaded++;
                    lastLine = line;
                    lines.Add(line);
                }

                var linesString = string.Join("\r\n", lines);

                linesReaded.Should().Be(4);
                lastLine.Should().NotBeNullOrWhiteSpace();
                lastLine.Should().EndWith("<<RECORD END");
                ((long)linesReaded).Should().Be(reader.CurrentRecordNumber);
                Assert.IsTrue(linesString.Contains(@">>RECORD START"));
                Assert.IsTrue(linesString.Contains(@"<<RECORD END"));
                Assert.IsTrue(linesString.Contains(@"LINE 1--"));
                Assert.IsFalse(linesString.Contains(@"LINE 2--"));
            }
        }

        #endregion

        #region MultiFileTextReader tests

        [TestMethod]
        [TestCategory(testCategory)]
        public void MultiFileTextReader_ReadChars()
        {
            // this test will read all the files that match the file names pattern and 
            // also all chars will get read counted then compared to file reported total size
            var multireader = MultiFileTextReaderFactory.GetMultiFileTextReader(Path.Combine(testfolderpath, "*.log"));
            var charRead = 0;
            // Read returns one character at a time and a negative value once every matched file is
            // used up, so charRead counts characters across all of the .log files.
            while (multireader.Read() >= 0)
            {
                charRead++;
            }

            // Checking for more than zero first means the test cannot pass by matching a
            // TotalChars of zero when no files were found.
            charRead.Should().BeGreaterThan(0);
            ((long)charRead).Should().Be(multireader.TotalChars);
        }

        [TestMethod]
        [TestCategory(testCategory)]
        public void MultiFileTextReader_ReadLines()
        {
            // this test will read all the files that match the file names pattern and 
            // also all lines will get read counted then compared to file reported total lines
            var multireader = MultiFileTextReaderFactory.GetMultiFileTextReader(Path.Combine(testfolderpath, "CSVdata*.csv"));
            var linesRead = 0;
            while (multireader.ReadLine() != null)
            {
                linesRead++;
            }

            linesRead.Should().BeGreaterThan(0);
            // The 2001 lines are the total for all files matching CSVdata*.csv, and TotalLines
            // must agree with it.
            linesRead.Should().Be(2001);
            ((long)linesRead).Should().Be(multireader.TotalLines);

            // this is to repeat the lines count for different file to make sure counter get reset
            multireader = MultiFileTextReaderFactory.GetMultiFileTextReader(Path.Combine(testfolderpath, "AdvancedStreamReaderSample.log"));
            // A new reader is made from the factory for a single file. Expecting exactly 26, not
            // 26 added to the earlier total, shows that TotalLines belongs to each reader and is
            // not shared between readers.
            linesRead = 0;
            while (multireader.ReadLine() != null)
            {
                linesRead++;
            }

            linesRead.Should().BeGreaterThan(0);
            linesRead.Should().Be(26);
            ((long)linesRead).Should().Be(multireader.TotalLines);
        }

        [TestMethod]
        [TestCategory(testCategory)]
        public void MultiFileTextReader_FilesDoNotExist()
        {
            var files = Path.Combine(testfolderpath, @"log4netXMLNotExists.txt");
            // Building the reader inside the lambda puts the failure inside act, so the exception
            // is caught whether the factory throws it or the first ReadLine does.
            Action act = () =>
            {
                var multireader = MultiFileTextReaderFactory.GetMultiFileTextReader(files);
                var linesRead = 0;
                while (multireader.ReadLine() != null)
                {
                    linesRead++;
                }
            };

            // The interpolated string is the reason FluentAssertions shows if the assertion fails;
            // it does not affect which exception is matched.
            act.Should().Throw<FileNotFoundException>($"there is no file named {files}");

        }

        #endregion

        #region StreamFactory test

        [TestMethod]
        [TestCategory(testCategory)]
        public void StreamFactoryTest_ReadTextStream()
        {
            var path = Path.Combine(new[] { testfolderpath, "log4jXmlLogs", "log4netXML.log" });
            // StreamFactory supplies the Stream, and AdvancedTextReader reads it line by line
            // until ReadLine returns null.
            var stream = new AdvancedTextReader(StreamFactory.GetStream(path));
            int count = 0;
            string line;
            string firstLine = "";
            while ((line = stream.ReadLine()) != null)
            {
                // firstLine is replaced only while it is still null or empty, so it ends up as the
                // first non-empty line, not always as line one.
                if (string.IsNullOrEmpty(firstLine))
                    firstLine = line;
                count++;
            }

            // 239 is the line count the test expects from this log4net XML sample. The next check
            // expects its first non-empty line to be a log4j:event element.
            count.Should().Be(239);
            firstLine.Should().StartWith("<log4j:event");
        }

        [TestMethod]
        [Ignore("Needs an encrypted sample and its key; StreamFactory does not decrypt")]
        [TestCategory(testCategory)]
        public void StreamFactoryTest_ReadCompressedAndEncryptedStream()
        {
            var path = Path.Combine(new[] { @"C:\Visual Studio Projects\lpl6\Tests\Assets\log4jXmlLogs\log4netXML.log.gz.encrypted" });
            // It reads the same way as the plain-text test and makes the same checks, so it passes
            // only if this stream gives the same 239 lines and the same first line.
            var stream = new AdvancedTextReader(StreamFactory.GetStream(path));
            int count = 0;
            string line;
            string firstLine = "";
            while ((line = stream.ReadLine()) != null)
            {
                if (string.IsNullOrEmpty(firstLine))
                    firstLine = line;
                count++;
            }

            count.Should().Be(239);
            firstLine.Should().StartWith("<log4j:event");
        }

        #endregion
    }
}
