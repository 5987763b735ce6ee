/*
 * Covers the filter agent and its expression parser. It checks routing of records to numbered
 * outputs and to False, conversion to SQL, KQL and query DSL, LIKE matching, rejection of mixed
 * and/or, and validation of field names. Expressions are JSON arrays: a [field, operator, value]
 * triple, "!" negating what follows, triples joined by "and" or "or", and "{Name}" naming another
 * field's value. Run tests feed one batch through a job, while conversion tests call
 * ExpressionReader.Evaluate directly.
 */
using System;
using System.Linq;
using Newtonsoft.Json.Linq;
using RalvaVik.Filter;
using RalvaVik.Filter.Parser;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    public class FilterTests
    {
        [Fact]
        public void Filter_routes_records_to_the_outputs_of_the_filters_they_match()
        {
            // (60,"ab") matches Filter and goes to Output. (10,"b") matches Filter2 because Name
            // equals Other. (70,"c") matches neither and goes to False. Filter3 is "null", so
            // Output3 gets nothing.
            var run = Run(Job("RalvaVik.Filter.Filter, RalvaVikFilter", new JArray(
                    Setting("Filter", "Filter", "[[\"Speed\", \">\", 50], \"and\", [\"Name\", \"startswith\", \"a\"]]"),
                    Setting("Filter", "Filter2", "[\"Name\", \"=\", \"{Other}\"]"),
                    Setting("Filter", "Filter3", "null")),
                "Speed:Double,Name:String,Other:String",
                new[] { new[] { new { Speed = 60, Name = "ab", Other = "x" }, new { Speed = 10, Name = "b", Other = "b" }, new { Speed = 70, Name = "c", Other = "z" } } }));

            Assert.Equal("ab", (string)run.Output("Output").Single()["Name"]);
            Assert.Equal("b", (string)run.Output("Output2").Single()["Name"]);
            Assert.Equal("c", (string)run.Output("False").Single()["Name"]);
            Assert.Empty(run.Output("Output3"));
        }

        [Fact]
        public void Expression_converts_to_sql_kql_and_query_dsl()
        {
            var filter = ExpressionReader.Evaluate("[\"!\", [\"Speed\", \">\", 50], \"or\", [\"Name\", \"contains\", \"o'k\"]]");

            // "!" negates the whole or-group. In SQL, contains becomes LIKE '%…%' with the single
            // quote doubled.
            Assert.Equal("NOT ((Speed > 50) OR (Name LIKE '%o''k%'))", filter.ConvertToSQL());
            Assert.Equal("not ((Speed > 50) or (Name contains \"o'k\"))", filter.ConvertToKQL());
            // KQL string literals escape backslashes and double quotes, and "=" renders as =~.
            Assert.Equal("(Path startswith \"C:\\\\temp\")", ExpressionReader.Evaluate("[\"Path\", \"startswith\", \"C:\\\\temp\"]").ConvertToKQL());
            Assert.Equal("(Size =~ \"5\\\" disk\")", ExpressionReader.Evaluate("[\"Size\", \"=\", \"5\\\" disk\"]").ConvertToKQL());
            // "<>" becomes a must_not around a term query.
            Assert.Equal("{ \"bool\": { \"must_not\": {\"term\": {\"Speed\": 5 }}}}", ExpressionReader.Evaluate("[\"Speed\", \"<>\", 5]").ConvertToQueryDSL());

            // An empty branch matches everything: an AND leaves it out, an OR holding it matches everything.
            var empty = new FilterExpressionBranch(false, true, new FilterExpressionBase[0]);
            // The expected text shows the second flag true giving AND and false giving OR. The
            // empty child drops out of an AND.
            var both = new FilterExpressionBranch(false, true, new[] { ExpressionReader.Evaluate("[\"Speed\", \">\", 50]"), empty, ExpressionReader.Evaluate("[\"Name\", \"=\", \"a\"]") });
            Assert.Equal("((Speed > 50) AND (Name = 'a'))", both.ConvertToSQL());
            Assert.Equal("((Speed > 50) and (Name =~ \"a\"))", both.ConvertToKQL());
            // Only the two non-empty children reach the must array.
            Assert.Equal(2, JObject.Parse(both.ConvertToQueryDSL())["bool"]["must"].Count());
            // An OR holding an empty child renders as "", matching everything.
            Assert.Equal("", new FilterExpressionBranch(false, false, new[] { filter, empty }).ConvertToSQL());
        }

        [Fact]
        public void Field_names_that_are_not_plain_words_stay_one_name_in_sql_and_kql()
        {
            // Names with spaces are quoted as SQL identifiers with inner double quotes doubled. A
            // "{…}" value is a field reference, not a string.
            Assert.Equal("(\"Unit Price\" < \"Last \"\"Net\"\" Price\")", ExpressionReader.Evaluate("[\"Unit Price\", \"<\", \"{Last \\\"Net\\\" Price}\"]").ConvertToSQL());
            Assert.Equal("(\"O'Brien Id\" = 5)", ExpressionReader.Evaluate("[\"O'Brien Id\", \"=\", 5]").ConvertToSQL());
            // KQL wraps such names in ['…'] and escapes a single quote with a backslash.
            Assert.Equal("(['Unit Price'] < ['Last \"Net\" Price'])", ExpressionReader.Evaluate("[\"Unit Price\", \"<\", \"{Last \\\"Net\\\" Price}\"]").ConvertToKQL());
            Assert.Equal("(['O\\'Brien Id'] =~ 5)", ExpressionReader.Evaluate("[\"O'Brien Id\", \"=\", 5]").ConvertToKQL());
        }

        [Fact]
        public void A_decimal_constant_compares_equal_to_the_same_double_in_the_record()
        {
            // The constant 19.99 must compare equal to the record's double 19.99; 20.0 goes to
            // False.
            var run = Run(Job("RalvaVik.Filter.Filter, RalvaVikFilter", new JArray(Setting("Filter", "Filter", "[\"Price\", \"=\", 19.99]")),
                "Price:Double", new[] { new[] { new { Price = 19.99 }, new { Price = 20.0 } } }));

            Assert.Equal(19.99, (double)run.Output("Output").Single()["Price"]);
            Assert.Equal(20.0, (double)run.Output("False").Single()["Price"]);
        }

        [Fact]
        public void Query_dsl_of_a_negated_or_branch_excludes_records_matching_any_child()
        {
            var filter = ExpressionReader.Evaluate("[\"!\", [\"Speed\", \">\", 50], \"or\", [\"Name\", \"=\", \"a\"]]");

            // A negated OR lists every child under must_not, so a record matching any one child is
            // excluded.
            Assert.Equal("{ \"bool\": {\"must_not\": [{ \"bool\": { \"filter\": { \"range\": {\"Speed\": { \"gt\": 50 }}}}},{ \"bool\": { \"must\": {\"match_phrase\": {\"Name\": \"a\" }}}}]}}", filter.ConvertToQueryDSL());
        }

        [Fact]
        public void Query_dsl_of_a_comparison_with_null_asks_whether_the_field_exists()
        {
            // "= null" tests that the field is absent, and "<> null" tests that it exists.
            Assert.Equal("{ \"bool\": { \"must_not\": {\"exists\": {\"field\": \"Name\" }}}}", ExpressionReader.Evaluate("[\"Name\", \"=\", null]").ConvertToQueryDSL());
            Assert.Equal("{ \"bool\": { \"must\": {\"exists\": {\"field\": \"Name\" }}}}", ExpressionReader.Evaluate("[\"Name\", \"<>\", null]").ConvertToQueryDSL());
        }

        [Fact]
        public void Like_pattern_matches_sql_wildcards()
        {
            // "_" matches exactly one character and "%" any run, anchored at the start. "abcde"
            // matches a_c%, and "xabc" does not.
            var like = ExpressionReader.Evaluate("[\"Name\", \"Like\", \"a_c%\"]");

            Assert.True(like.Evaluate(JObject.Parse("{\"Name\": \"abcde\"}")));
            Assert.False(like.Evaluate(JObject.Parse("{\"Name\": \"xabc\"}")));
            Assert.Equal("(Name LIKE 'a_c%')", like.ConvertToSQL());
        }

        [Fact]
        public void Mixing_and_with_or_is_rejected()
        {
            // "and" and "or" at one level raise a plain Exception whose message mentions mixing.
            var ex = Assert.Throws<Exception>(() => ExpressionReader.Evaluate("[[\"A\", \"=\", 1], \"and\", [\"B\", \"=\", 2], \"or\", [\"C\", \"=\", 3]]"));
            Assert.Contains("mixing", ex.Message);
        }

        [Fact]
        public void Validate_names_fields_missing_from_the_stream()
        {
            // The stream offers only Speed. Filter references Sped and {Limit}, while Filter2 and
            // Filter3 are valid. So there is a single error, numbered 1, listing the names in
            // order of appearance.
            var filter = new RalvaVik.Filter.Filter();
            filter.OnRequestParentOutputAttributes += (s, e) => e.ParentOutputs = new[] { new XMIoT.Framework.Attribute("Speed", XMIoT.Framework.Settings.Enums.Types.Double) };

            var errors = filter.Validate(new System.Collections.Generic.Dictionary<string, string>
            {
                ["Filter"] = "[\"Sped\", \">\", \"{Limit}\"]", ["Filter2"] = "[\"Speed\", \"<\", 5]", ["Filter3"] = "[\"Speed\", \"=\", 0]"
            });

            Assert.Equal("Error 1: Filter references fields not found in the stream - Sped, Limit", Assert.Single(errors));
        }
    }
}
