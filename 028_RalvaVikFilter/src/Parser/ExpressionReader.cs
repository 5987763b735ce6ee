/*
 * Parses a filter written as a JSON array into a tree of reader nodes. Inspect returns that tree,
 * while Evaluate also converts it into filter expression objects. An array with no nested arrays
 * is a single statement of field, operator and value, optionally prefixed by "!". An array that
 * contains arrays is a group, joined by one repeated "and" or "or" and also optionally prefixed by
 * "!". A string right-hand value wrapped in braces, such as "{other}", becomes a comparison
 * against another field; any other value becomes a constant comparison.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;
using RalvaVik.Filter;

namespace RalvaVik.Filter.Parser
{
    /// <summary>
    /// Shared base that lets groups and statements sit in one tree; it carries no data of its own.
    /// </summary>
    public abstract class ExpressionReaderNode
    {
    }

    internal class ExpressionReaderBranch : ExpressionReaderNode
    {
        public bool Negate { get; set; }
        /// <summary>
        /// Stays false unless an "and" symbol is read, so single-child groups and "or" groups look
        /// the same here.
        /// </summary>
        public bool And { get; set; }
        public List<ExpressionReaderNode> Children;
        public ExpressionReaderBranch()
        {
            Children = new List<ExpressionReaderNode>();
            And = false;
            Negate = false;
        }
    }

    internal class ExpressionReaderLeaf : ExpressionReaderNode
    {
        public bool Negate { get; set; }
        public string Left { get; set; }
        public Comparisons Comparison { get; set; }
        /// <summary>
        /// Holds a long, double, string, bool, DateTime or null, as set by ExtractStatement.
        /// </summary>
        public Object Right { get; set; }
    }

    public static class ExpressionReader
    {
        public static ExpressionReaderNode Inspect(string source)
        {
            // Parsing throws unless source is a JSON array.
            var data   = JArray.Parse(source);
            return EvaluateExpression(data);
        }

        public static FilterExpressionBase Evaluate(string source)
        {
            var data     = JArray.Parse(source);
            var reader   = EvaluateExpression(data);
            return ConvertToFilter(reader);
        }

        /// <summary>
        /// Non-negated single-child groups are unwrapped first, so [[["a","=",1]]] converts to a
        /// plain leaf. A negated single-child group stays a branch so that its negation is kept.
        /// </summary>
        private static FilterExpressionBase ConvertToFilter(ExpressionReaderNode node)
        {
            while (node is ExpressionReaderBranch branch && branch.Children.Count == 1 && branch.Negate == false) node = branch.Children[0];

            if (node is ExpressionReaderBranch branchNode)
            {
                // Select is deferred, so children are converted only when the branch enumerates
                // the sequence, and any conversion exception surfaces then.
                IEnumerable<FilterExpressionBase> children = branchNode.Children.Select(child => ConvertToFilter(child));
                return new FilterExpressionBranch(branchNode.Negate, branchNode.And, children);
            }

            if (node is ExpressionReaderLeaf leafNode)
            {
                // "{price}" yields a field comparison against price with the braces stripped. A
                // lone "{" fails the closing-brace check and stays a constant.
                if (leafNode.Right is string data && data.Length > 0 && data[0] == '{' && data[data.Length - 1] == '}')
                {
                    return new FilterExpressionSelf(leafNode.Negate, leafNode.Left, leafNode.Comparison, data.Substring(1, data.Length - 2));
                }
                else
                {
                    return new FilterExpressionConstant(leafNode.Negate, leafNode.Left, leafNode.Comparison, leafNode.Right);
                }
            }

            throw new Exception("Unrecognised Filter Expression node");
        }

        private static ExpressionReaderNode EvaluateExpression(JArray expression)
        {
            // An empty array also takes this path and is then rejected by the three-or-four item
            // count check.
            if (expression.All(t => t.Type != JTokenType.Array))
            {
                return ExtractStatement(expression);
            }
            
            var branch = new ExpressionReaderBranch();
            var first = expression[0];
            int next = 0;
            // Only index 0 is checked for negation; a "!" anywhere else in a group fails as an
            // unexpected symbol.
            if (first.Type == JTokenType.String && first.Value<string>() == "!")
            {
                branch.Negate = true;
                next = 1;
            }
            // last records the previous token type, so a symbol is accepted only directly after a
            // nested array. lastsym keeps the first symbol read, and every later symbol must match
            // it.
            JTokenType last = JTokenType.None;
            string lastsym = null;
            
            for (; next < expression.Count; next++)
            {
                var token = expression[next];
                if (token.Type == JTokenType.Array)
                {
                    var child = EvaluateExpression((JArray) token);
                    branch.Children.Add(child);
                    last = token.Type;
                    
                    continue;
                }
                
                // Example: [[a],"and",[b],"and",[c]] gives three children with And true, while
                // [[a],"and",[b],"or",[c]] throws on the mixing check. ["and",[a]] throws because
                // no array comes before the symbol. Adjacent arrays with no symbol between them
                // are accepted, and so is a trailing symbol, as in [[a],"and"].
                if (token.Type == JTokenType.String)
                {
                    string symbol = token.Value<string>();
                    if (lastsym == null)
                    {
                        lastsym = symbol;
                    }
                    else if (lastsym != symbol)
                    {
                        throw new Exception("Unexpected mixing of \"and\" and \"or\" in expression.");
                    }
                    if (last == JTokenType.Array)
                    {
                        if (symbol == "or")
                        {
                            branch.And = false;
                        }
                        else if (symbol == "and")
                        {
                            branch.And = true;
                        }
                        else
                        {
                            throw new Exception("Unexpected string symbol");
                        }
                    }
                    else
                    {
                        throw new Exception("Unexpected mix of string symbol and expression arrays");
                    }
                    last = token.Type;

                    continue;
                }

                // Numbers, booleans, null and objects placed directly in a group are rejected.
                throw new Exception("Unexpected symbol type.");
            }

            return branch;
        }
        private static ExpressionReaderLeaf ExtractStatement(JArray statement)
        {
            var eval = new ExpressionReaderLeaf();
            int next = 0;
            
            // Four items are allowed only with a leading "!". next then shifts so that the field,
            // operator and value are read from indices 1 to 3.
            if (statement.Count == 4)
            {
                var first = statement[0];
                if (first.Type == JTokenType.String && first.Value<string>() == "!")
                {
                    eval.Negate = true;
                    next = 1;
                }
                else
                {
                    throw new Exception("Malformed statement - expected a negation operator");
                }
            }
            else if (statement.Count != 3)
            {
                throw new Exception($"Malformed statement - Expected three or four statement values but got {statement.Count}");
            }
            
            var esym = statement[next];
            if (esym.Type != JTokenType.String)
            {
                throw new Exception($"Malformed statement - expected the left side to be an identifier.");
            }
            eval.Left = esym.Value<string>();

            var operand = statement[next + 1];
            // Operator names are matched case-sensitively, so "Like" and "contains" are accepted
            // but "like" and "Contains" are not.
            Comparisons GetComparison(string op)
            {
                switch (op)
                {
                    case "=": return Comparisons.Equal;
                    case "<>": return Comparisons.NotEqual;
                    case ">": return Comparisons.GreaterThan;
                    case ">=": return Comparisons.GreaterThanOrEqual;
                    case "<": return Comparisons.LessThan;
                    case "<=": return Comparisons.LessThanOrEqual;
                    case "Like": return Comparisons.StringLike;
                    case "Not Like": return Comparisons.StringNotLike;
                    case "contains": return Comparisons.StringContains;
                    case "notcontains": return Comparisons.StringNotContains;
                    case "startswith": return Comparisons.StringBeginsWith;
                    case "endswith": return Comparisons.StringEndsWith;

                    default: throw new Exception("Malformed statement - '" + operand.Value<string>() + "' is not an accepted operator.");
                }
            }
            if (operand.Type != JTokenType.String)
            {
                throw new Exception($"Malformed statement - expected an operand.");
            }
            eval.Comparison = GetComparison(operand.Value<string>());
            
            var right = statement[next + 2];
            // JSON integers are stored as long and other numbers as double. With Json.NET's
            // default date handling, ISO-formatted date strings arrive as Date tokens and become
            // DateTime values, so they never reach the brace check as strings. Arrays, objects and
            // other token types are rejected.
            switch (right.Type)
            {
                case JTokenType.Integer:    eval.Right = right.Value<long>();     break;
                case JTokenType.Float:      eval.Right = right.Value<double>();   break;
                case JTokenType.String:     eval.Right = right.Value<string>();   break;
                case JTokenType.Boolean:    eval.Right = right.Value<bool>();     break;
                case JTokenType.Date:       eval.Right = right.Value<DateTime>(); break;
                case JTokenType.Null:       eval.Right = null;                    break;
                default:
                    throw new Exception("Unsupported right hand statement value.");
            }
                
            return eval;
        } 
    }
}
