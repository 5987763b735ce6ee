/*
 * Runs SQL against an in-memory SQLite connection that has ParsingModule registered and the helper
 * functions bound, creating virtual tables over small files written to a temporary directory for
 * each instance. Each table test writes its input, issues CREATE VIRTUAL TABLE with the file path
 * and an input-format option, then reads one value back through Scalar. The function tests call
 * the bound SQL functions directly. The last two tests build SQL with QueryBuilder and either run
 * it or compare its text. Dispose resets the static grok alias collection, then closes the
 * connection and deletes the directory.
 */
using System;
using System.Data.SQLite;
using System.IO;
using AlreLor.UniversalLogParser.Common;
using AlreLor.UniversalLogParser.Common.SQLiteExtensions;
using AlreLor.TextUtils;
using Xunit;

namespace AlreLorUniversalLogParserCommon.Tests
{
    /// <summary>
    /// xUnit builds a new instance for each test, so every test gets its own database and its own
    /// directory; the static grok alias state is what they share.
    /// </summary>
    public class ParsingModuleTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID in "N" form keeps the directory name unique, so concurrent runs do not
        /// share input files.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "lplc_" + Guid.NewGuid().ToString("N"));
        private readonly SQLiteConnection _cn = new SQLiteConnection("Data Source=:memory:");

        public ParsingModuleTests()
        {
            Directory.CreateDirectory(_dir);
            _cn.Open();
            // The connection has to be open and the module registered before any CREATE VIRTUAL
            // TABLE ... USING ParsingModule can run.
            _cn.CreateModule(new ParsingModule());
            Helpers.BindAllFunction(_cn);
        }

        public void Dispose()
        {
            // Runs before the directory is deleted, because RegexFunctionsAcceptGrok points the
            // collection at that directory.
            GrokAliasesCollection.Reset();
            _cn.Dispose();
            Directory.Delete(_dir, true);
        }

        private string WriteFile(string name, string text)
        {
            var path = Path.Combine(_dir, name);
            File.WriteAllText(path, text);
            return path;
        }

        private object Scalar(string sql)
        {
            // Used for DDL as well as queries: a CREATE statement yields no row, and a SQL NULL
            // comes back as DBNull.Value.
            using (var cmd = new SQLiteCommand(sql, _cn)) return cmd.ExecuteScalar();
        }

        [Fact]
        public void CsvFileQueriedWithWhereAndAggregate()
        {
            // The __INT and __REAL suffixes in the header are not part of the column names the
            // queries use, which are Status and Bytes.
            var csv = WriteFile("access.csv", "Host,Status__INT,Bytes__REAL\nweb1,200,100\nweb2,404,50\nweb1,200,300.5\n");
            Scalar($"CREATE VIRTUAL TABLE t USING ParsingModule('{csv}', '-i:CSV')");
            // Only the two web1 rows have status 200, so the sum is 100 + 300.5 = 400.5.
            Assert.Equal(400.5, Scalar("SELECT SUM(Bytes) FROM t WHERE Host = 'web1' AND Status = 200"));
            Assert.Equal(3L, Scalar("SELECT COUNT(*) FROM t"));
        }

        [Fact]
        public void UnknownInputFormatFailsTheCreate()
        {
            var csv = WriteFile("a.csv", "A\n1\n");
            // The CREATE statement itself fails, and any exception type is accepted.
            Assert.ThrowsAny<Exception>(() => Scalar($"CREATE VIRTUAL TABLE t USING ParsingModule('{csv}', '-i:NOSUCHFORMAT')"));
        }

        [Fact]
        public void InputFormatIsFoundUnderATurkishCulture()
        {
            var log = WriteFile("app.log", "started\nstopped\n");
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // Under tr-TR, upper- and lower-casing of 'i' and 'I' differs from the invariant
            // culture, so a lookup that cases "TextLine" by the thread culture could miss it;
            // finally restores the old culture for later tests on this thread.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("tr-TR");
            try
            {
                Scalar($"CREATE VIRTUAL TABLE t USING ParsingModule('{log}', '-i:TextLine')");
                // Each line of the text file is one row, so two lines give two rows.
                Assert.Equal(2L, Scalar("SELECT COUNT(*) FROM t"));
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void TsvFileIsSplitOnTabs()
        {
            var tsv = WriteFile("a.tsv", "Name\tCount\nx\t2\ny\t5\n");
            Scalar($"CREATE VIRTUAL TABLE t USING ParsingModule('{tsv}', '-i:TSV')");
            // Only y has Count above 3, which holds only if the tab split yields two separate
            // columns.
            Assert.Equal("y", Scalar("SELECT Name FROM t WHERE Count > 3"));
        }

        [Fact]
        public void TokenFunctionsSplitOnSeparators()
        {
            // Indexes are zero-based and the separator defaults to a comma: token 1 is "b", the
            // prefix runs up to and including token 1 ("a,b"), and the suffix starts at it
            // ("b,c").
            Assert.Equal("b|a,b|b,c", Scalar("SELECT EXTRACT_TOKEN('a,b,c', 1) || '|' || EXTRACT_PREFIX('a,b,c', 1, ',') || '|' || EXTRACT_SUFFIX('a,b,c', 1, ',')"));
            // A negative index counts from the end, so -1 gives the last token.
            Assert.Equal("c", Scalar("SELECT EXTRACT_TOKEN('a,b,c', -1, ',')"));
            // An index past the last token gives NULL rather than an error.
            Assert.Equal(DBNull.Value, Scalar("SELECT EXTRACT_TOKEN('a,b,c', 5, ',')"));
        }

        [Fact]
        public void SuffixTakesTheDefaultSeparator()
        {
            Assert.Equal("b,c", Scalar("SELECT EXTRACT_SUFFIX('a,b,c', 1)"));
        }

        [Fact]
        public void TokenFunctionsTakeTheDefaultSeparatorForNull()
        {
            // A NULL separator behaves as if the argument were left out, giving the same
            // comma-based results.
            Assert.Equal("a,b|b,c|b", Scalar("SELECT EXTRACT_PREFIX('a,b,c', 1, NULL) || '|' || EXTRACT_SUFFIX('a,b,c', 1, NULL) || '|' || EXTRACT_TOKEN('a,b,c', 1, NULL)"));
        }

        [Fact]
        public void PathFunctionsSplitPaths()
        {
            // The path drops the file name, the extension comes without its dot, and the boolean
            // from PATH_IS_ROOTED concatenates as 1.
            Assert.Equal("/var/log|app.log|log|/var/log/app.txt|1",
                Scalar("SELECT EXTRACT_PATH('/var/log/app.log') || '|' || EXTRACT_FILENAME('/var/log/app.log') || '|' || EXTRACT_EXTENSION('/var/log/app.log') || '|' || PATH_CHANGE_EXTENSION(PATH_COMBINE('/var/log', 'app.log'), '.txt') || '|' || PATH_IS_ROOTED('/var/log')"));
        }

        [Fact]
        public void DateFunctionsParseAndFormat()
        {
            // en-GB reads the day first, so 05/03/2024 is 5 March and prints as 2024-03-05.
            Assert.Equal("2024-03-05 14:30", Scalar("SELECT Dt_ToString(Dt_ParseExact('05/03/2024 14:30', 'dd/MM/yyyy HH:mm', 'en-GB'), 'yyyy-MM-dd HH:mm', 'en-US')"));
            // Unparseable text gives NULL instead of raising.
            Assert.Equal(DBNull.Value, Scalar("SELECT Dt_Parse('not a date', 'en-US')"));
        }

        [Fact]
        public void RegexFunctionsAcceptGrok()
        {
            // One alias per line: the name, a space, then the pattern.
            WriteFile("base.grokpatterns", "IP \\d+(?:\\.\\d+){3}\nNUMBER \\d+\n");
            GrokAliasesCollection.DefaultGrokPatternsDirectory = _dir;
            // Reset comes after the directory change, so the aliases are read from the file just
            // written.
            GrokAliasesCollection.Reset();
            // %{IP:client} expands to the IP alias inside a named group client, and that group's
            // value is returned.
            Assert.Equal("10.0.0.7", Scalar("SELECT Rx_Get_Group_Value('client 10.0.0.7 connected', '%{IP:client}', 'client')"));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT GROK('status 404', 'status\\s%{NUMBER:code}')")));
            // '[0-9]+' matches "1" and "22", which is two matches; the replace below puts one '#'
            // in place of each.
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT Rx_Matches_Count('a1b22', '[0-9]+')")));
            Assert.Equal("a#b#", Scalar("SELECT Rx_Replace('a1b22', '[0-9]+', '#')"));
        }

        [Fact]
        public void RegexFunctionsGiveNullForNullArguments()
        {
            // A NULL pattern gives NULL for both GROK and Rx_Replace.
            Assert.Equal(DBNull.Value, Scalar("SELECT GROK('status 404', NULL)"));
            Assert.Equal(DBNull.Value, Scalar("SELECT Rx_Replace('a1b22', NULL, '#')"));
        }

        [Fact]
        public void MaskSensitiveInformationRemovesPasswordLines()
        {
            // The whole line containing "password" is replaced by the mask text, the other line is
            // kept, and the line feed between them stays.
            Assert.Equal("ok\n***", Scalar("SELECT MASK_SENSITIVE_INFORMATION('ok' || char(10) || 'user password: x', '***')"));
        }

        [Fact]
        public void ReadTextLinesSkipsAndLimits()
        {
            var f = WriteFile("lines.txt", "l1\nl2\nl3\nl4\n");
            // With 2 and 1 the result is l2 and l3: one line skipped and two kept, joined with
            // Environment.NewLine.
            Assert.Equal("l2" + Environment.NewLine + "l3", Scalar($"SELECT READ_TEXT_LINES('{f}', 2, 1)"));
            // A missing file gives NULL rather than an error.
            Assert.Equal(DBNull.Value, Scalar("SELECT READ_TEXT_LINES('/no/such/file.txt')"));
        }

        [Fact]
        public void QueryBuilderQueryRunsOverTheLog()
        {
            // Uses local time formatted with the invariant culture, so each row falls inside or
            // outside the 30-minute window whatever the machine's culture.
            string ago(int minutes) => DateTime.Now.AddMinutes(-minutes).ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
            var csv = WriteFile("web.csv", $"Url,HTTPStatus__INT,TimeCreated__DATETIME\n/a,200,{ago(5)}\n/b,404,{ago(5)}\n/c,503,{ago(5)}\n/d,201,{ago(5)}\n/e,200,{ago(40)}\n");
            var options = new QueryBuilderOptions { Select = "COUNT(*)", From = "datasource", Where = "Url <> '/d'", FilterDate = QueryBuilder.FilterByDateEnum.Last30Minutes, HttpStatusCodeFilter = QueryBuilder.HttpStatusCodeFilterEnum.Success | QueryBuilder.HttpStatusCodeFilterEnum.ServerError };
            var sql = new QueryBuilder().GetQuery(csv, "CSV", "", options);
            // /e is outside the last 30 minutes, /b's 404 is neither a success nor a server error,
            // and the Where drops /d, which leaves /a and /c: 2.
            Assert.Equal(2L, Scalar(sql));
            options.Where = "Url = '/a' OR Url = '/e'";
            // The OR names /e, but the time filter still drops it, so only /a counts.
            Assert.Equal(1L, Scalar(new QueryBuilder().GetQuery(csv, "CSV", "", options)));
        }

        [Fact]
        public void QueryBuilderWritesLevelFilterAndClauses()
        {
            // A null Limit writes no LIMIT clause.
            var options = new QueryBuilderOptions { From = "t", Distinct = true, FilterLevel = QueryBuilder.FilterLevelEnum.Warning | QueryBuilder.FilterLevelEnum.Error, OrderBy = "1", Limit = null };
            // The flagged levels become an IN list in the order Warning, Error; CRLF is folded to
            // LF so the comparison holds for either line ending.
            Assert.Equal("SELECT DISTINCT * FROM t\nWHERE\nEventTypeName IN ('Warning','Error')\nORDER BY 1\n", new QueryBuilder().GetSelectStatement(options).Replace("\r\n", "\n"));
        }
    }
}
