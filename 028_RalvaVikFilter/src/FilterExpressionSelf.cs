/*
 * Represents a filter leaf that compares two fields of the same data object. Both fields are
 * looked up by name when the filter is evaluated, and both are emitted as column names in SQL and
 * KQL. Non-empty SQL or KQL text is wrapped in parentheses, with NOT or not in front when the leaf
 * is negated.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace RalvaVik.Filter 
{
    internal class FilterExpressionSelf : FilterExpressionLeaf
    {
        public string RightParameter { get; }

        public FilterExpressionSelf(bool negate, string leftParam, Comparisons expr, string rightParam) : base(negate, leftParam, expr)
        {
            RightParameter = rightParam;
        }

        protected override bool EvaluateSelf(JObject data)
        {
            dynamic left = data[LeftParameter];
            dynamic right = data[RightParameter];
            return EvaluateExpression(left, right);
        }
        public override string ConvertToSQL()
        {
            var str = SqlName(LeftParameter) + GetOperandSql(ComparisonExpression, SqlName(RightParameter));
            if (!string.IsNullOrWhiteSpace(str))
            {
                str = (Negate ? " NOT " : "") + "(" + str + ")";
            }
            return str;
        }
        public override string ConvertToKQL()
        {
            var str = KqlName(LeftParameter) + GetOperandKql(ComparisonExpression, KqlName(RightParameter));
            if (!string.IsNullOrWhiteSpace(str))
            {
                str = (Negate ? " not " : "") + "(" + str + ")";
            }
            return str;
        }

        public override string ConvertToQueryDSL()
        {
            // The right field name is handed over as the value, so the type passed here is always
            // string.
            return GetOperandQueryDSL(ComparisonExpression, RightParameter, RightParameter.GetType());
        }
    }
}
