/*
 * Routes each batch of incoming JSON events to up to three outputs, one per configured filter
 * expression, and sends events that match none of the set filters to a "False" output. Create
 * parses the three filter parameters once into expression trees held in fields. Receive then
 * applies those trees to every event. A blank or "null" parameter leaves its expression null and
 * its output silent. The configuration form's field lists and the validity check both use the
 * parent's output attributes, fetched by raising OnRequestParentOutputAttributes. Validate parses
 * each set filter with ExpressionReader.Inspect and uses FindFieldNames to check that every field
 * it names exists in the incoming stream.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using RalvaVik.Filter.Parser;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using Attribute = XMIoT.Framework.Attribute;

namespace RalvaVik.Filter
{
    public class Filter : IAgent, IReceivingAgent
    {
        #region Constants

        /// <summary>
        /// Endpoint name used both to ask the parent for attributes and as the source of this
        /// agent's output attributes, since events leave as received.
        /// </summary>
        private const string InputEndpoint = "Input";
        /// <summary>
        /// Configuration keys for the three filters; each key's expression feeds the output in the
        /// same position (Output, Output2, Output3).
        /// </summary>
        private const string FilterParam1 = "Filter";
        private const string FilterParam2 = "Filter2";
        private const string FilterParam3 = "Filter3";

        #endregion

        #region Fields

        /// <summary>
        /// Set by Create, and replaced by GetConfigurationTemplate with one built from the given
        /// parameters.
        /// </summary>
        private Configuration config;
        /// <summary>
        /// Null when its parameter is blank or "null"; Receive then publishes nothing on that
        /// output and counts the filter as not matching when it builds the "False" set.
        /// </summary>
        private FilterExpressionBase filterExpression1;
        private FilterExpressionBase filterExpression2;
        private FilterExpressionBase filterExpression3;

        #endregion

        #region IAgent Members

        public long UniqueId { get; set; }

        public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;

        public event EventHandler<OnPublishArgs> OnPublish;

        public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;

        public void Create(Configuration configuration)
        {
            config = configuration;

            // Each parameter is parsed once here, so Receive only evaluates. The literal string
            // "null" counts as unset, the same rule the loop in Validate applies.
            filterExpression1 = string.IsNullOrWhiteSpace(config[FilterParam1]) || config[FilterParam1] == "null"
                ? null
                : RalvaVik.Filter.Parser.ExpressionReader.Evaluate(config[FilterParam1]);
            filterExpression2 = string.IsNullOrWhiteSpace(config[FilterParam2]) || config[FilterParam2] == "null"
                ? null
                : RalvaVik.Filter.Parser.ExpressionReader.Evaluate(config[FilterParam2]);
            filterExpression3 = string.IsNullOrWhiteSpace(config[FilterParam3]) || config[FilterParam3] == "null"
                ? null
                : RalvaVik.Filter.Parser.ExpressionReader.Evaluate(config[FilterParam3]);
        }

        public void Destroy()
        {
        }

        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            config = new Configuration { Parameters = parameters };

            Settings settings = Settings.Parse(template);
            new Populator(parameters, true).Populate(settings);

            // The attribute list is projected three times below, giving one option list per
            // filter. Each option uses the attribute name as both display text and value, and
            // carries the attribute's type.
            IEnumerable<Attribute> inputAttributes = GetInputAttributes(InputEndpoint, parameters);

            (settings.Find(FilterParam1) as XMIoT.Framework.Settings.Filter).Fields = 
                inputAttributes.Select(i => new TypedOption()
                {
                    DisplayMemeber = i.Name,
                    ValueMemeber = i.Name,
                    Type = i.Type
                }).ToList();

            (settings.Find(FilterParam2) as XMIoT.Framework.Settings.Filter).Fields =
                inputAttributes.Select(i => new TypedOption()
                {
                    DisplayMemeber = i.Name,
                    ValueMemeber = i.Name,
                    Type = i.Type
                }).ToList();

            (settings.Find(FilterParam3) as XMIoT.Framework.Settings.Filter).Fields =
                inputAttributes.Select(i => new TypedOption()
                {
                    DisplayMemeber = i.Name,
                    ValueMemeber = i.Name,
                    Type = i.Type
                }).ToList();

            return settings.ToString();
        }

        public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            OnRequestParentOutputAttributesArgs args =
                new OnRequestParentOutputAttributesArgs(UniqueId, endpoint);

            // Raised synchronously; this method sets nothing on args.ParentOutputs itself, so only
            // what the handlers leave there is returned.
            OnRequestParentOutputAttributes.Invoke(this, args);

            return args.ParentOutputs;
        }

        public IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            // Output attributes equal the parent's input attributes, because Receive republishes
            // the received objects without changing their shape.
            return this.GetInputAttributes(InputEndpoint, parameters);
        }

        public void Receive(string endpointName, JArray events)
        {
            // Lazy: each Where below enumerates the array again, and any child that is not a JSON
            // object makes the cast throw at that point.
            IEnumerable<JObject> data = events.Children().Cast<JObject>();

            // Unset filters leave these arrays empty, so the publish checks below skip their
            // outputs.
            JObject[] filtered = new JObject[0];
            JObject[] filtered2 = new JObject[0];
            JObject[] filtered3 = new JObject[0];

            if (filterExpression1 != null)
            {
                // Outputs are not exclusive: an event that satisfies both Filter and Filter2
                // appears in both Output and Output2.
                filtered = data.Where(p => filterExpression1.Evaluate(p)).ToArray();
            }

            if (filterExpression2 != null)
            {
                filtered2 = data.Where(p => filterExpression2.Evaluate(p)).ToArray();
            }

            if (filterExpression3 != null)
            {
                filtered3 = data.Where(p => filterExpression3.Evaluate(p)).ToArray();
            }

            // Each output is published only when non-empty, so a batch with no matches raises no
            // event on that endpoint.
            if (filtered.Length > 0)
            {
                OnPublish(this, new OnPublishArgs(JArray.FromObject(filtered), "Output"));
            }

            if (filtered2.Length > 0)
            {
                OnPublish(this, new OnPublishArgs(JArray.FromObject(filtered2), "Output2"));
            }

            if (filtered3.Length > 0)
            {
                OnPublish(this, new OnPublishArgs(JArray.FromObject(filtered3), "Output3"));
            }

            // Collects events matching none of the set filters. An unset filter counts as not
            // matching, so with all three unset every event lands here. Each filter is evaluated
            // again here rather than reusing the arrays above.
            JObject[] others = data.Where(p => 
                    (filterExpression1 == null || !filterExpression1.Evaluate(p)) && 
                    (filterExpression2 == null || !filterExpression2.Evaluate(p)) &&
                    (filterExpression3 == null || !filterExpression3.Evaluate(p))
                ).ToArray();

            if (others.Length > 0)
            {
                OnPublish(this, new OnPublishArgs(JArray.FromObject(others), "False"));
            }
        }

        public void Start()
        {
        }

        public string[] Validate(IDictionary<string, string> parameters)
        {
            List<string> errors = new List<string>();

            IEnumerable<Attribute> inputs = GetInputAttributes(InputEndpoint, parameters);

            // This error needs all three parameters to be the literal "null"; blank values count
            // as unset only in the loop below.
            if (parameters[FilterParam1] == "null" && parameters[FilterParam2] == "null" && parameters[FilterParam3] == "null")
            {
                // Error numbers follow the list size, so messages read Error 1, Error 2 and so on,
                // in the order the problems are found.
                errors.Add($"Error {errors.Count + 1}: Specify at least one filter criteria.");
            }
            else
            {
                List<string> filterNames = new List<string>();
                filterNames.Add(FilterParam1);
                filterNames.Add(FilterParam2);
                filterNames.Add(FilterParam3);

                foreach (string filterName in filterNames)
                {
                    // A blank value or "null" is an unset filter, as Create reads it: nothing to inspect.
                    if (parameters.ContainsKey(filterName) && !string.IsNullOrWhiteSpace(parameters[filterName]) && parameters[filterName] != "null")
                    {
                        ExpressionReaderNode filterNode = null;

                        try
                        {
                            // A parse failure becomes a numbered error and leaves filterNode null,
                            // so the field check is skipped for that filter.
                            filterNode = ExpressionReader.Inspect(parameters[filterName]);
                        }
                        catch (Exception ex)
                        {
                            errors.Add($"Error {errors.Count + 1}: Filter expression is not formatted correctly - {ex.Message}");
                        }

                        if (filterNode != null)
                        {
                            // Distinct reports each missing field once even if the expression
                            // names it repeatedly. A field is missing when no input attribute has
                            // exactly that name; string == is ordinal and case-sensitive.
                            List<string> unreferencedFields = Filter.FindFieldNames(filterNode).Distinct().Where(fieldName => !inputs.Any(i => i.Name == fieldName)).ToList();
                            if (unreferencedFields.Any())
                            {
                                errors.Add($"Error {errors.Count + 1}: Filter references fields not found in the stream - {string.Join(", ", unreferencedFields)}");
                            }
                        }
                    }
                }
            }

            return errors.ToArray();
        }

        /// <summary>
        /// Lazy iterator over the field names in an expression, depth-first in child order. Because
        /// it is lazy, the exception for an unknown node type surfaces only when enumeration
        /// reaches that node.
        /// </summary>
        internal static IEnumerable<string> FindFieldNames(ExpressionReaderNode node)
        {
            ExpressionReaderLeaf leaf = node as ExpressionReaderLeaf;
            if (leaf != null)
            {
                // The left side of a leaf is always taken as a field name.
                yield return leaf.Left;

                string right = leaf.Right as string;
                // A right side written as {name} refers to another field. For example, Right
                // "{limit}" yields Substring(1, 5) = "limit". Right "30", or a right side that is
                // not a string, yields nothing more.
                if (right != null && right.StartsWith("{") && right.EndsWith("}"))
                {
                    yield return right.Substring(1, right.Length - 2);
                }

                yield break;
            }

            ExpressionReaderBranch branch = node as ExpressionReaderBranch;
            if (branch != null)
            {
                foreach (ExpressionReaderNode child in branch.Children)
                {
                    foreach (string token in FindFieldNames(child))
                    {
                        yield return token;
                    }
                }

                yield break;
            }

            throw new Exception("Unknown expression type - " + node.GetType().Name);
        }

        #endregion
    }
}
