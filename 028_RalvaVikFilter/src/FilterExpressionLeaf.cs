/*
 * Holds the field name and comparison of one filter condition and turns it into either a
 * true/false answer over two values or a piece of SQL, KQL or Elasticsearch query DSL text.
 * Subclasses supply the right-hand value. EvaluateExpression compares in memory. GetOperandSql and
 * GetOperandKql return only the operator and value, which a caller places after a field name
 * quoted with SqlName or KqlName. GetOperandQueryDSL instead returns a whole JSON query that
 * already names the field and applies Negate itself.
 */
using System;
using System.Text.RegularExpressions;
using Newtonsoft.Json;

namespace RalvaVik.Filter
{
    internal abstract class FilterExpressionLeaf : FilterExpressionBase
    {
        public string LeftParameter { get; }
        public Comparisons ComparisonExpression { get; }

        protected FilterExpressionLeaf(bool negate, string leftParam, Comparisons op) : base(negate)
        {
            LeftParameter = leftParam;
            ComparisonExpression = op;
        }

        /// <summary>
        /// Both operands are dynamic, so the six relational cases use whatever operator the runtime
        /// types define. Two ints compare numerically, two strings compare by value with == and !=,
        /// and a mix such as int with string throws at run time. The string cases cast both sides
        /// to string, so a non-string operand throws there too. StringLike treats right as a
        /// regular expression that may match anywhere in left: left "order-42" with right "\d+"
        /// gives true.
        /// </summary>
        protected bool EvaluateExpression(dynamic left, dynamic right)
        {
            switch (ComparisonExpression)
            {
                case Comparisons.Equal:
                    return left == right;
                case Comparisons.NotEqual:
                    return left != right;
                case Comparisons.LessThan:
                    return left < right;
                case Comparisons.LessThanOrEqual:
                    return left <= right;
                case Comparisons.GreaterThan:
                    return left > right;
                case Comparisons.GreaterThanOrEqual:
                    return left >= right;
                case Comparisons.StringLike:
                    return Regex.IsMatch((string)left, (string)right);
                case Comparisons.StringNotLike:
                    return !Regex.IsMatch((string)left, (string)right);
                case Comparisons.StringContains:
                    return ((string)left).Contains((string)right);
                case Comparisons.StringNotContains:
                    return !((string)left).Contains((string)right);
                case Comparisons.StringBeginsWith:
                    return ((string)left).StartsWith((string)right);
                case Comparisons.StringEndsWith:
                    return ((string)left).EndsWith((string)right);
                default:
                    // Reached only for a Comparisons value not handled by the cases above.
                    throw new Exception("Unsupported comparison");
            }
        }

        /// <summary>
        /// Builds the text that follows a column name in a SQL condition. Relational values are
        /// appended through ToString with no quoting, so they must already be in SQL form. String
        /// comparisons strip surrounding single quotes, escape the rest and add LIKE wildcards. For
        /// example, StringContains with 'abc' gives " LIKE '%abc%'" and StringBeginsWith with abc
        /// gives " LIKE 'abc%'". Unknown comparisons give an empty string.
        /// </summary>
        protected string GetOperandSql(Comparisons op, dynamic right)
        {
            switch (op)
            {
                case Comparisons.Equal:
                    {
                        // A null right side must become IS NULL, because = NULL is never true in
                        // SQL; NotEqual likewise becomes IS NOT NULL.
                        if (right == null)
                            return " IS NULL ";
                        else
                            return " = " + right?.ToString();
                    }
                case Comparisons.NotEqual:
                    {
                        if (right == null)
                            return " IS NOT NULL ";
                        else
                            return " <> " + right?.ToString();
                    }
                case Comparisons.GreaterThan:
                    return " > " + right?.ToString();
                case Comparisons.GreaterThanOrEqual:
                    return " >= " + right?.ToString();
                case Comparisons.LessThan:
                    return " < " + right?.ToString();
                case Comparisons.LessThanOrEqual:
                    return " <= " + right?.ToString();
                case Comparisons.StringLike:
                    // Trim removes every leading and trailing single quote, so 'abc' and abc give
                    // the same pattern. The characters % and _ are not escaped, so they keep their
                    // LIKE meaning.
                    return " LIKE '" + EscapeSqlText((string)right.ToString().Trim('\'')) + "'";
                case Comparisons.StringContains:
                    return " LIKE '%" + EscapeSqlText((string)right.ToString().Trim('\'')) + "%'";
                case Comparisons.StringBeginsWith:
                    return " LIKE '" + EscapeSqlText((string)right.ToString().Trim('\'')) + "%'";
                case Comparisons.StringEndsWith:
                    return " LIKE '%" + EscapeSqlText((string)right.ToString().Trim('\'')) + "'";
                case Comparisons.StringNotLike:
                    return " NOT LIKE '" + EscapeSqlText((string)right.ToString().Trim('\'')) + "'";
                case Comparisons.StringNotContains:
                    return " NOT LIKE '%" + EscapeSqlText((string)right.ToString().Trim('\'')) + "%'";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Doubled quotes are collapsed first and then every quote is doubled, so it's and it''s
        /// both become it''s; already-escaped text is not escaped twice.
        /// </summary>
        private static string EscapeSqlText(string value)
        {
            return value.Replace("''", "'").Replace("'", "''");
        }

        // A name that is not a plain word is written as a quoted identifier, so its text stays one name.
        protected static string SqlName(string name)
        {
            // The pattern accepts a letter or underscore followed only by word characters: Amount
            // stays as is, Order Id becomes "Order Id", and a"b becomes "a""b" with the inner
            // quote doubled.
            return Regex.IsMatch(name, @"^[^\W\d]\w*\z") ? name : "\"" + name.Replace("\"", "\"\"") + "\"";
        }

        /// <summary>
        /// Uses the same test as SqlName; any other name becomes a bracketed, single-quoted KQL
        /// name with backslashes and quotes backslash-escaped, so O'Brien becomes ['O\'Brien'].
        /// </summary>
        protected static string KqlName(string name)
        {
            return Regex.IsMatch(name, @"^[^\W\d]\w*\z") ? name : "['" + name.Replace("\\", "\\\\").Replace("'", "\\'") + "']";
        }

        /// <summary>
        /// KQL counterpart of GetOperandSql. The value is appended exactly as passed, so string
        /// values must arrive already quoted. Equal and NotEqual use =~ and !~, KQL's
        /// case-insensitive equality. StringLike shares contains with StringContains, and
        /// StringNotLike shares !contains with StringNotContains.
        /// </summary>
        protected string GetOperandKql(Comparisons op, dynamic right)
        {
            switch (op)
            {
                case Comparisons.Equal:
                    {
                        return " =~ " + right?.ToString();
                    }
                case Comparisons.NotEqual:
                    {
                        return " !~ " + right?.ToString();
                    }
                case Comparisons.GreaterThan:
                    return " > " + right?.ToString();
                case Comparisons.GreaterThanOrEqual:
                    return " >= " + right?.ToString();
                case Comparisons.LessThan:
                    return " < " + right?.ToString();
                case Comparisons.LessThanOrEqual:
                    return " <= " + right?.ToString();
                case Comparisons.StringLike:
                case Comparisons.StringContains:
                    return " contains " + right.ToString();
                case Comparisons.StringBeginsWith:
                    return " startswith " + right.ToString();
                case Comparisons.StringEndsWith:
                    return " endswith " + right.ToString();
                case Comparisons.StringNotLike:
                case Comparisons.StringNotContains:
                    return " !contains " + right.ToString();
                default:
                    return "";
            }
        }

        /// <summary>
        /// First rewrites right by datatype. A DateTime becomes a quoted "yyyy-MM-dd HH:mm:ss"
        /// string and a bool becomes true or false. A string gets wildcards for the string
        /// comparisons and is then JSON-quoted. Other types, such as numbers, are written unquoted
        /// through ToString. Unknown comparisons return an empty string, which also skips the
        /// Negate wrapping at the end.
        /// </summary>
        protected string GetOperandQueryDSL(Comparisons op, dynamic right, Type datatype)
        {
            string queryBody = "";
            if (right != null)
            {
                if (datatype == typeof(string) || datatype == typeof(bool) || datatype == typeof(DateTime))
                {
                    if (datatype == typeof(DateTime)) {
                        right = "\"" + ((DateTime)right).ToString("yyyy-MM-dd HH:mm:ss") + "\"";
                    }
                    else if (datatype == typeof(bool))
                    {
                        // bool.ToString gives True or False, while JSON literals must be
                        // lowercase.
                        right = right.ToString().ToLower();
                    }
                    else
                    {
                        switch (op)
                        {
                            case Comparisons.StringLike:
                            case Comparisons.StringNotLike:
                            case Comparisons.StringContains:
                            case Comparisons.StringNotContains:
                                // Here StringLike is a substring wildcard search, *value*, not a
                                // regular expression as in EvaluateExpression.
                                right = "*" + right?.ToString() + "*";
                                break;
                            case Comparisons.StringBeginsWith:
                                right = right?.ToString() + "*";
                                break;
                            case Comparisons.StringEndsWith:
                                right = "*" + right?.ToString();
                                break;
                        }
                        // JsonConvert.ToString wraps the text in double quotes and
                        // backslash-escapes inner quotes, so abc* becomes "abc*" and can be
                        // spliced straight into the JSON below.
                        right = JsonConvert.ToString((string)right?.ToString());
                    }
                }
            }
            switch (op)
            {
                case Comparisons.StringLike:
                case Comparisons.StringContains:
                case Comparisons.StringBeginsWith:
                case Comparisons.StringEndsWith:
                    // The four positive string cases share one query_string search on the field.
                    // Leading wildcards and wildcard analysis are switched on so patterns such as
                    // *abc work. StringEndsWith with abc on field Name gives query "*abc" with
                    // default_field "Name".
                    queryBody = "{ \"bool\": { \"must\":  { \"query_string\": { \"query\": " + right?.ToString() + ", \"default_field\": " + JsonConvert.ToString(LeftParameter) + ", \"analyze_wildcard\": true, \"allow_leading_wildcard\": true }}}}";
                    break;
                case Comparisons.StringNotLike:
                case Comparisons.StringNotContains:
                    queryBody = "{ \"bool\": { \"must_not\":  { \"query_string\": { \"query\": " + right?.ToString() + ", \"default_field\": " + JsonConvert.ToString(LeftParameter) + ", \"analyze_wildcard\": true, \"allow_leading_wildcard\": true }}}}";
                    break;
                case Comparisons.Equal:
                    // A null value means the field is absent, so Equal null becomes must_not
                    // exists and NotEqual null becomes must exists. Non-null strings use
                    // match_phrase, which matches analysed text; other types use an exact term.
                    if (right == null)
                    {
                        queryBody = "{ \"bool\": { \"must_not\": {\"exists\": {\"field\": " + JsonConvert.ToString(LeftParameter) + " }}}}";
                    }
                    else if (datatype == typeof(string))
                    {
                        queryBody = "{ \"bool\": { \"must\": {\"match_phrase\": {" + JsonConvert.ToString(LeftParameter) + ": " + right?.ToString() + " }}}}";
                    }
                    else
                    {
                        queryBody = "{ \"bool\": { \"must\": {\"term\": {" + JsonConvert.ToString(LeftParameter) + ": " + right?.ToString() + " }}}}";
                    }
                    break;
                case Comparisons.NotEqual:
                    if (right == null)
                    {
                        queryBody = "{ \"bool\": { \"must\": {\"exists\": {\"field\": " + JsonConvert.ToString(LeftParameter) + " }}}}";
                    }
                    else if (datatype == typeof(string))
                    {
                        queryBody = "{ \"bool\": { \"must_not\": {\"match_phrase\": {" + JsonConvert.ToString(LeftParameter) + ": " + right?.ToString() + " }}}}";
                    }
                    else
                    {
                        queryBody = "{ \"bool\": { \"must_not\": {\"term\": {" + JsonConvert.ToString(LeftParameter) + ": " + right?.ToString() + " }}}}";
                    }
                    break;
                case Comparisons.GreaterThan:
                    // With a null value the range bound is written as the JSON literal null.
                    queryBody = "{ \"bool\": { \"filter\": { \"range\": {" + JsonConvert.ToString(LeftParameter) + ": { \"gt\": " + (right?.ToString() ?? "null") + " }}}}}";
                    break;
                case Comparisons.GreaterThanOrEqual:
                    queryBody = "{ \"bool\": { \"filter\": { \"range\": {" + JsonConvert.ToString(LeftParameter) + ": { \"gte\": " + (right?.ToString() ?? "null") + " }}}}}";
                    break;
                case Comparisons.LessThan:
                    queryBody = "{ \"bool\": { \"filter\": { \"range\": {" + JsonConvert.ToString(LeftParameter) + ": { \"lt\": " + (right?.ToString() ?? "null") + " }}}}}";
                    break;
                case Comparisons.LessThanOrEqual:
                    queryBody = "{ \"bool\": { \"filter\": { \"range\": {" + JsonConvert.ToString(LeftParameter) + ": { \"lte\": " + (right?.ToString() ?? "null") + " }}}}}";
                    break;
                default:
                    queryBody = "";
                    break;
            }

            // Negate wraps the whole query in one more must_not, so a negated NotEqual ends up as
            // a must_not nested inside a must_not.
            if(!string.IsNullOrEmpty(queryBody) && Negate)
            {
                queryBody = "{ \"bool\": { \"must_not\": " + queryBody + "}}";
            }

            return queryBody;
        }

    }
}
