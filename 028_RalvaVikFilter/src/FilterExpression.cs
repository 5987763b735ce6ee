/*
 * Represents a parsed filter as a tree of expressions that can test a JSON object and render
 * itself as SQL, KQL or a JSON bool query. Every node carries a Negate flag, which Evaluate
 * applies after the node's own test, so subclasses supply only the un-negated test. A branch
 * combines its children with AND or OR, stopping at the first child that decides the result, and
 * renders by recursing into them. In the SQL and KQL forms, and in a query with several children,
 * a child that renders empty counts as matching everything. Such a child drops out of an AND and
 * makes an OR render empty.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Newtonsoft.Json.Linq;

namespace RalvaVik.Filter
{
    public abstract class FilterExpressionBase
    {
        protected FilterExpressionBase(Boolean negate)
        {
            this.Negate = negate;
        }

        public Boolean Negate { get; }

        /// <summary>
        /// Subclasses test only the un-negated condition here; callers go through Evaluate.
        /// </summary>
        protected abstract Boolean EvaluateSelf(JObject data);
        /// <summary>
        /// Branches read an empty result from any of these renderers as no restriction.
        /// </summary>
        public abstract String ConvertToSQL();
        public abstract String ConvertToKQL();
        public abstract String ConvertToQueryDSL();

        public Boolean Evaluate(JObject data)
        {
            Boolean raw = this.EvaluateSelf(data);

            // Negation applies to this node's whole result, so on a branch it inverts the combined
            // children, not each child.
            return this.Negate ? !raw : raw;
        }

        [Obsolete("Please use the overload that returns a string.")]
        public void ConvertToSQL(ref String sql)
        {
            // Overwrites sql with the result of the parameterless overload; any prior value is
            // discarded, not appended to.
            sql = this.ConvertToSQL();
        }
    }

    public class FilterExpressionBranch : FilterExpressionBase
    {
        /// <summary>
        /// The child sequence is copied into an array at construction, so later changes to the
        /// source sequence do not affect the branch.
        /// </summary>
        private FilterExpressionBase[] Children { get; }
        /// <summary>
        /// True combines the children with AND, false with OR.
        /// </summary>
        private Boolean AndStatement { get; }

        public FilterExpressionBranch(Boolean negate, Boolean andStatement, IEnumerable<FilterExpressionBase> childExpressions) 
            : base(negate)
        {
            this.Children = childExpressions.ToArray();
            this.AndStatement = andStatement;
        }

        protected override bool EvaluateSelf(JObject data)
        {
            // An empty branch matches every object before negation, so a negated empty branch
            // matches none.
            if (this.Children.Length == 0)
            {
                return true;
            }

            if (this.AndStatement)
            {
                // Stops at the first failing child, so later children are not evaluated; the OR
                // loop below stops at the first passing child.
                foreach (FilterExpressionBase child in this.Children)
                {
                    if (!child.Evaluate(data))
                    {
                        return false;
                    }
                }

                return true;
            }
            else
            {
                foreach (FilterExpressionBase child in this.Children)
                {
                    if (child.Evaluate(data))
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        public override String ConvertToSQL()
        {
            // A child that renders empty (an empty branch, which matches everything in Evaluate) is
            // left out of an AND; under OR it makes the whole branch match everything, so the branch
            // renders empty as an empty branch does.
            String[] children = this.Children.Select(c => c.ConvertToSQL()).Where(c => c.Length > 0).ToArray();
            // For example, an OR of three children where one renders empty leaves children.Length
            // at 2, which is less than 3, so the result is empty.
            if (children.Length == 0 || (!this.AndStatement && children.Length < this.Children.Length))
            {
                return String.Empty;
            }

            // A single remaining child is returned without parentheses unless negated: child "x"
            // gives "x", or "NOT (x)" when negated.
            if (children.Length == 1)
            {
                String child = children[0];
                if (this.Negate)
                {
                    return "NOT (" + child + ")";
                }
                else
                {
                    return child;
                }
            }
            else
            {
                // For example, children "a" and "b" under a negated AND give "NOT (a AND b)"; the
                // outer parentheses make NOT apply to the whole group.
                StringBuilder builder = new StringBuilder();
                
                if (this.Negate)
                {
                    builder.Append("NOT ");
                }

                builder.Append("(");
                for (int i = 0; i < children.Length; i++)
                {
                    String child = children[i];

                    if (i > 0)
                    {
                        builder.Append(!this.AndStatement ? " OR " : " AND ");
                    }

                    builder.Append(child);
                }
                builder.Append(")");

                return builder.ToString();
            }
        }

        /// <summary>
        /// Follows the same rules as ConvertToSQL, but with the lowercase keywords not, and, or.
        /// </summary>
        public override String ConvertToKQL()
        {
            String[] children = this.Children.Select(c => c.ConvertToKQL()).Where(c => c.Length > 0).ToArray();
            if (children.Length == 0 || (!this.AndStatement && children.Length < this.Children.Length))
            {
                return String.Empty;
            }

            if (children.Length == 1)
            {
                String child = children[0];
                if (this.Negate)
                {
                    return "not (" + child + ")";
                }
                else
                {
                    return child;
                }
            }
            else
            {
                StringBuilder builder = new StringBuilder();

                if (this.Negate)
                {
                    builder.Append("not ");
                }

                builder.Append("(");
                for (int i = 0; i < children.Length; i++)
                {
                    String child = children[i];

                    if (i > 0)
                    {
                        builder.Append(!this.AndStatement ? " or " : " and ");
                    }

                    builder.Append(child);
                }
                builder.Append(")");

                return builder.ToString();
            }
        }

        public override String ConvertToQueryDSL()
        {
            List<String> must = new List<String>();
            List<String> mustNot = new List<String>();
            List<String> should = new List<String>();
            List<String> shouldNot = new List<String>();

            if (this.Children.Length == 0)
            {
                return String.Empty;
            }

            // A single child goes into must, or into must_not when negated, whatever the AND/OR
            // flag, since AND and OR treat one child the same.
            if (this.Children.Length == 1)
            {
                String child = this.Children[0].ConvertToQueryDSL();

                if (!this.Negate)
                {
                    must.Add(child);
                }
                else
                {
                    mustNot.Add(child);
                }
            }
            else
            {
                // Each child is rendered once; an empty child in an OR returns at once and
                // discards the clauses gathered so far.
                for (int i = 0; i < this.Children.Length; i++)
                {
                    String child = this.Children[i].ConvertToQueryDSL();

                    // An empty child matches everything, as in the SQL and KQL forms: an AND leaves
                    // it out, and an OR holding it matches everything.
                    if (child.Length == 0)
                    {
                        if (this.AndStatement) continue;
                        return String.Empty;
                    }

                    if (!this.Negate)
                    {
                        if (this.AndStatement)
                        {
                            must.Add(child);
                        }
                        else
                        {
                            // A bool query with only should clauses matches when at least one of
                            // them matches, which gives OR.
                            should.Add(child);
                        }
                    }
                    else
                    {
                        // Under negation an AND branch gathers its children into one bool clause
                        // placed in must_not, so only records matching all of them are excluded;
                        // an OR branch puts every child into must_not.
                        if (this.AndStatement)
                        {
                            must.Add(child);
                        }
                        else
                        {
                            // NOT (a OR b) equals NOT a AND NOT b, so each child goes into
                            // must_not on its own.
                            mustNot.Add(child);
                        }
                    }
                }

                // For example, a negated AND of A and B yields must_not [{ "bool": {"must":
                // [A,B]}}], which excludes only records matching both.
                if (this.Negate && this.AndStatement)
                {
                    mustNot.Add(@"{ ""bool"": {""must"": [" + String.Join(",", must) + "]}}");
                    must.Clear();
                }
            }

            // Sections are joined with commas in the order must, must_not, should, then wrapped.
            // For example, a non-negated AND of A and B gives { "bool": {"must": [A,B]}}.
            String dsl = String.Empty;

            if (must.Count > 0)
            {
                dsl = @"""must"": [" + String.Join(",", must) + "]";
            }

            if (mustNot.Count > 0)
            {
                dsl = (!String.IsNullOrEmpty(dsl) ? dsl + "," : "") + @"""must_not"": [" + String.Join(",", mustNot) + "]";
            }

            if (should.Count > 0)
            {
                dsl = (!String.IsNullOrEmpty(dsl) ? dsl + "," : "") + @"""should"": [" + String.Join(",", should) + "]";
            }

            if (shouldNot.Count > 0)
            {
                dsl = (!String.IsNullOrEmpty(dsl) ? dsl + "," : "") + @"""should_not"": [" + String.Join(",", shouldNot) + "]";
            }

            // With no clauses gathered, the result stays empty, following the same no-restriction
            // rule the other renderers use.
            if (!String.IsNullOrEmpty(dsl))
            {
                dsl = @"{ ""bool"": {" + dsl + "}}";
            }

            return dsl;
        }
    }
}
