/*
 * Represents a filter leaf that compares one field of the data against a fixed value, and renders
 * that comparison as an in-memory check, SQL, KQL or a query DSL fragment. For Like and Not Like,
 * the constructor turns the SQL-style pattern into an anchored regular expression once. Evaluation
 * then hands that pattern, instead of the raw constant, to the shared comparison routine. The SQL
 * and KQL renderers quote string and boolean constants themselves, then wrap any non-empty result
 * in parentheses, with NOT when negated.
 */
using System;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace RalvaVik.Filter
{
    internal class FilterExpressionConstant : FilterExpressionLeaf
    {
        public object RightConstant { get; }
        private readonly string likePattern;

        public FilterExpressionConstant(bool negate, string leftParam, Comparisons op, object rightConstant) : base(negate, leftParam, op)
        {
            if ((op == Comparisons.StringLike) || (op == Comparisons.StringNotLike))
            {
                // The cast throws if a Like constant is not a string. Escaping first keeps regex
                // metacharacters literal, and the later replacements restore only the wildcards
                // and bracket ranges. For example, a%_b becomes ^a.*?.b$.
                var regexStr = new StringBuilder(Regex.Escape((string)rightConstant));
                regexStr.Insert(0, '^');
                regexStr.Append('$');
                //Regex %
                regexStr.Replace("%", ".*?").Replace("_", ".");
                //Unescape for build [^0-9] range section
                regexStr.Replace("\\[", "[").Replace("\\]", "]").Replace("\\^", "^");
                //Set regex pattern
                likePattern = regexStr.ToString();
            }
            RightConstant = rightConstant;
        }
        
        protected override bool EvaluateSelf(JObject data)
        {
            dynamic left = data[LeftParameter];
            // likePattern is set only for Like operators, so every other operator receives the
            // constant unchanged.
            dynamic right = likePattern ?? RightConstant;
            return EvaluateExpression(left, right);
        }

        public override string ConvertToSQL()
        {
            var right = RightConstant;
            if (right != null)
            {
                // Embedded single quotes are doubled, so O'Neil becomes 'O''Neil', and a boolean
                // true becomes 'True'.
                if (right.GetType() == typeof(string) || right.GetType() == typeof(bool))
                {
                    right = "'" + right.ToString().Replace("'", "''") + "'";
                }
            }
            var str = SqlName(LeftParameter) + GetOperandSql(ComparisonExpression, right);
            if (!string.IsNullOrWhiteSpace(str))
            {
                str = (Negate ? " NOT " : "") + "(" + str + ")";
            }

            return str;
        }
        public override string ConvertToKQL()
        {
            var right = RightConstant;
            if (right != null)
            {
                if (right.GetType() == typeof(string)  || right.GetType() == typeof(bool))
                {
                    // Backslashes are escaped before quotes so the backslashes added for quotes
                    // are not doubled again; a"b becomes "a\"b".
                    right = "\"" + right.ToString().Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
                }
            }
            var str = "";
            // A null constant yields KQL only for Equal and NotEqual, through isnull. Any other
            // operator leaves the string empty, and the method returns it without parentheses or
            // not.
            if (right == null)
            {
                if (ComparisonExpression == Comparisons.Equal)
                    str = "isnull(" + KqlName(LeftParameter) + ") == true";
                else if (ComparisonExpression == Comparisons.NotEqual)
                    str = "isnull(" + KqlName(LeftParameter) + ") == false";
            }
            else
                str = KqlName(LeftParameter) + GetOperandKql(ComparisonExpression, right);
            if (!string.IsNullOrWhiteSpace(str))
            {
                str = (Negate ? " not " : "") + "(" + str + ")";
            }

            return str;
        }

        public override string ConvertToQueryDSL()
        {
            // The type passed is null when the constant is null.
            return GetOperandQueryDSL(ComparisonExpression, RightConstant, RightConstant?.GetType());
        }
    }
}
