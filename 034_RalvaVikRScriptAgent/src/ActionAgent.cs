/*
 * Runs a user-supplied R script over incoming JSON events through R.NET. Create gives each agent
 * instance its own R environment, named from UniqueId, and wraps the configured script in a
 * with(...) block. Before the script, that block turns DateTime inputs into POSIXct; after it,
 * DateTime outputs are formatted back to strings. Receive then either evaluates the script once
 * per event, using scalar R symbols, or once per batch, on a data frame bound as Input. Upstream
 * and own attribute lists are cached in fields, so Create must run before Receive, and results go
 * out through OnPublish on the Output endpoint.
 */
using Newtonsoft.Json.Linq;
using RDotNet;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using XMIoT.Framework.Settings.Enums;
using AttributeLocal = XMIoT.Framework.Attribute;

namespace RalvaVik.RScriptAgent
{

    public class ActionAgent : IAgent, IReceivingAgent
    {
        private const string InputEndpoint = "Input";
        private const string OutputEndpoint = "Output";
        private const string ScriptParameter = "Script";
        private const string OutputsParameter = "Outputs";
        private const string NameRow = "Name";
        private const string TypeRow = "Type";
        private const string PayloadChangeParameter = "PayloadChange";
        private const string PayloadChangeNew = "New";
        private const string PayloadChangeSame = "Same";

        /// <summary>
        /// Set from the "BulkScript" configuration value in Create; a missing or unparseable value
        /// leaves the agent in single-event mode.
        /// </summary>
        private bool BulkScript = false;

        /// <summary>
        /// Upstream attribute list, fetched from the host on the first GetParentAttributes call and
        /// reused by every later caller, including Validate and GetConfigurationTemplate.
        /// </summary>
        private IReadOnlyList<AttributeLocal> parentOutputs;
        /// <summary>
        /// Attributes read back from R after each evaluation. Once this is set, GetOutputAttributes
        /// returns it and ignores the parameters of later calls.
        /// </summary>
        private IReadOnlyList<AttributeLocal> ownOutputs;
        /// <summary>
        /// Runs once per process before any instance exists, so the R environment variables are in
        /// place before REngine.GetInstance is called in Create.
        /// </summary>
        static ActionAgent()
        {
            REngine.SetEnvironmentVariables();
        }
        public long UniqueId { get; set; }
        private REnvironment REngineEnvironment { get; set; }

        /// <summary>
        /// Data frame column names in parent attribute order, so index i lines up with column i
        /// built by ColumnSelect.
        /// </summary>
        private string[] bulkColumnNames;
        /// <summary>
        /// Extractors keyed by attribute name. Each Func return type must match the cast
        /// ColumnSelect uses for the same type, or that cast throws InvalidCastException.
        /// </summary>
        private IReadOnlyDictionary<string, Delegate> delegates;

        /// <summary>
        /// For example, UniqueId 42 gives "IoT_R_Env_42", the global R symbol that the script's
        /// with() block uses to reach this agent's environment.
        /// </summary>
        private string EnvironmentName => $"IoT_R_Env_{UniqueId}";
        private string Script { get; set; }

        public event EventHandler<OnPublishArgs> OnPublish;
        public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
        public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;

        /// <summary>
        /// The environment must be bound under EnvironmentName before any evaluation, because the
        /// built script refers to it by that name.
        /// </summary>
        public void Create(Configuration configuration)
        {
            // The engine is shared by the process; each agent gets a child of the global
            // environment so its variables sit apart from other agents' by name.
            REngine engine = REngine.GetInstance(null);
            engine.AutoPrint = false;
            this.REngineEnvironment = engine.CreateEnvironment(engine.GlobalEnvironment);
            engine.SetSymbol(EnvironmentName, this.REngineEnvironment);

            // Only a parseable "true" turns bulk mode on.
            this.BulkScript = bool.TryParse(configuration["BulkScript"], out var bs) && bs;

            IReadOnlyList<AttributeLocal> parentOutputs = GetParentAttributes();

            // with(env,{...}) evaluates the script inside this agent's environment, so plain
            // assignments such as x <- 1 land there and GetSymbol can read them back.
            var scriptBuilder = new StringBuilder()
                .Append("with(")
                .Append(EnvironmentName)
                .Append(",{");

            // Inputs reach R as "yyyy-MM-dd HH:mm:ss" strings, so each DateTime input is converted
            // first. An attribute Ts yields "Ts <- as.POSIXct(Ts)", or "Input$Ts <-
            // as.POSIXct(Input$Ts)" in bulk mode.
            foreach (var output in parentOutputs.Where(o => o.Type == XMIoT.Framework.Settings.Enums.Types.DateTime))
            {
                scriptBuilder.AppendFormat("{0} <- as.POSIXct({0})", BulkScript ? "Input$" + output.Name : output.Name).AppendLine();
            }

            // First() throws if the configuration has no input endpoint. ToArray stores a fixed
            // snapshot of the computed list.
            this.ownOutputs = GetOutputAttributes(configuration.InputEndpoints.First().Name, configuration.Parameters).ToArray();

            scriptBuilder.AppendLine(configuration.Parameters[ScriptParameter]);

            // Formats DateTime outputs with the R pattern that matches "yyyy-MM-dd HH:mm:ss",
            // which RStringToDateTime expects when reading values back.
            foreach (var output in this.ownOutputs.Where(o => o.Type == XMIoT.Framework.Settings.Enums.Types.DateTime))
            {
                scriptBuilder.AppendFormat("{0} <- format({0}, format=\"%Y-%m-%d %H:%M:%S\")", BulkScript ? "Input$" + output.Name : output.Name).AppendLine();
            }

            // The closing "})" ends the with block opened above.
            this.Script = scriptBuilder.AppendLine("})").ToString();

            if (BulkScript)
            {
                // The array has one slot per parent attribute; an attribute whose type reaches the
                // default case keeps a null name and gets no delegate.
                this.bulkColumnNames = new string[parentOutputs.Count];
                var delegates = new Dictionary<string, Delegate>();
                this.delegates = delegates;

                for (int i = 0; i < parentOutputs.Count; i++)
                {
                    // Each lambda captures this loop-local output, so every extractor reads its
                    // own property by name.
                    var output = parentOutputs[i];
                    bulkColumnNames[i] = output.Name;

                    switch (parentOutputs[i].Type)
                    {
                        case XMIoT.Framework.Settings.Enums.Types.Boolean:
                            delegates[output.Name] = (Func<JToken, bool>)(j => j[output.Name].Value<bool>());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.DateTime:
                            // DateTime values cross into R as strings and are converted there by
                            // the prefix lines built above.
                            delegates[output.Name] = (Func<JToken, string>)(j => DateTimeToRString(j[output.Name].Value<DateTime>()));
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Double:
                            delegates[output.Name] = (Func<JToken, double>)(j => j[output.Name].Value<double>());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Integer:
                            delegates[output.Name] = (Func<JToken, int>)(j => j[output.Name].Value<int>());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Long:
                            // Convert.ToInt32 throws OverflowException for values outside the
                            // Int32 range, as in single mode.
                            // Validate only warns about Long inputs.
                            delegates[output.Name] = (Func<JToken, int>)(j => Convert.ToInt32(j[output.Name].Value<long>()));
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.String:
                            delegates[output.Name] = (Func<JToken, string>)(j => j[output.Name].Value<string>());
                            break;
                        default:
                            continue;
                    }
                }
            }
        }

        /// <summary>
        /// Only this agent's environment is closed and disposed; the process-wide engine stays.
        /// </summary>
        public void Destroy()
        {
            this.REngineEnvironment.Close();
            this.REngineEnvironment.Dispose();
        }

        /// <summary>
        /// Fills the script box keywords: parent attributes tagged Input, then output attributes
        /// whose names are not already keywords, tagged Output. In bulk mode each name gets an
        /// "Input$" prefix to match data frame column access.
        /// </summary>
        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            Settings configuration = Settings.Parse(template);
            new Populator(parameters, true).Populate(configuration);

            var bulkScript = configuration.Find("BulkScript") as CheckBox;

            ScriptBox scriptBox = configuration.Find(ScriptParameter) as ScriptBox;

            scriptBox.ScriptKeywords = new List<ScriptKeyword>();

            scriptBox.ScriptKeywords.AddRange(GetParentAttributes().Select(sp => new ScriptKeyword { Name = bulkScript.Value ? "Input$" + sp.Name : sp.Name, Type = InputEndpoint }));

            scriptBox.ScriptKeywords.AddRange(GetOutputAttributes(OutputEndpoint, parameters).Where(
                o => !scriptBox.ScriptKeywords.Any(sk => sk.Name == o.Name)).Select(osp => new ScriptKeyword { Name = bulkScript.Value ? "Input$" + osp.Name : osp.Name, Type = OutputEndpoint }));
            
            return configuration.ToString();
        }

        /// <summary>
        /// Raises the request event once for the Input endpoint and copies the answer into an
        /// array; later calls return that copy without asking the host again.
        /// </summary>
        private IReadOnlyList<AttributeLocal> GetParentAttributes()
        {
            if (parentOutputs == null)
            {
                var args = new OnRequestParentOutputAttributesArgs(this.UniqueId, InputEndpoint);
                OnRequestParentOutputAttributes.Invoke(this, args);

                this.parentOutputs = args.ParentOutputs.ToArray();
            }

            return this.parentOutputs;
        }

        /// <summary>
        /// The agent declares no fixed input attributes of its own, whatever the endpoint or
        /// parameters.
        /// </summary>
        public IEnumerable<AttributeLocal> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            return Array.Empty<AttributeLocal>();
        }

        /// <summary>
        /// With PayloadChange "New" only the Outputs grid rows are used, with "Same" only the
        /// parent attributes, and with any other value both, parent attributes first. The endpoint
        /// argument is not used.
        /// </summary>
        public IEnumerable<AttributeLocal> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            if (ownOutputs == null)
            {

                // Returns empty without caching, so a later call with PayloadChange present can
                // still build the list.
                if (!parameters.ContainsKey(PayloadChangeParameter))
                {
                    return Array.Empty<AttributeLocal>();
                }

                var payloadChange = parameters[PayloadChangeParameter];
                var list = new List<AttributeLocal>();
                if (payloadChange != PayloadChangeNew)
                {
                    list.AddRange(GetParentAttributes());
                }
                if (payloadChange != PayloadChangeSame && parameters.ContainsKey(OutputsParameter))
                {
                    var outputsGrid = new Grid { Value = parameters[OutputsParameter] };
                    // Each grid row gives a name and a type name; Enum.Parse throws if the type
                    // text is not a Types member.
                    list.AddRange(outputsGrid.Rows.Select(row => new AttributeLocal((string)row[NameRow], (XMIoT.Framework.Settings.Enums.Types)Enum.Parse(typeof(XMIoT.Framework.Settings.Enums.Types), (string)row[TypeRow]))));
                }
                this.ownOutputs = list;
            }

            return this.ownOutputs;
        }

        /// <summary>
        /// endpointName is not used; the mode chosen in Create decides the path.
        /// </summary>
        public void Receive(string endpointName, JArray events)
        {
            if (BulkScript)
            {
                BulkRecieve(events);
            }
            else
            {
                SingleReceive(events);
            }
        }

        /// <summary>
        /// All payloads are published together after the whole batch, so an exception on any event
        /// means nothing from that batch is published.
        /// </summary>
        private void SingleReceive(JArray events)
        {
            IReadOnlyList<AttributeLocal> parentOutputs = GetParentAttributes();

            JArray outArray = new JArray();

            foreach (JObject jObject in events)
            {
                // Each parent attribute becomes a length-one R vector under its own name in the
                // agent's environment.
                foreach (var output in parentOutputs)
                {
                    SymbolicExpression store = null;
                    switch (output.Type)
                    {
                        case XMIoT.Framework.Settings.Enums.Types.String:
                            store = REngineEnvironment.Engine.CreateCharacter(jObject[output.Name].Value<string>());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Double:
                            store = REngineEnvironment.Engine.CreateNumeric(jObject[output.Name].Value<double>());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Boolean:
                            store = REngineEnvironment.Engine.CreateLogical(jObject[output.Name].Value<bool>());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Integer:
                            store = REngineEnvironment.Engine.CreateInteger(jObject[output.Name].Value<int>());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.DateTime:
                            store = REngineEnvironment.Engine.CreateCharacter(DateTimeToRString(jObject[output.Name].Value<DateTime>()));
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Long:
                            // Long inputs are narrowed to R integers; values outside the Int32
                            // range throw OverflowException.
                            store = REngineEnvironment.Engine.CreateInteger(Convert.ToInt32(jObject[output.Name].Value<long>()));
                            break;
                        default:
                            throw new Exception($"Unexpected input variable type - {output.Type}");
                    }
                    // Symbols persist between events, so an output the script leaves unassigned
                    // for an event keeps the value from an earlier one.
                    REngineEnvironment.SetSymbol(output.Name, store);
                }

                REngineEnvironment.Engine.Evaluate(this.Script);

                var jPayload = new JObject();
                outArray.Add(jPayload);
                // Only the first element of each R vector is read, and the order of ownOutputs
                // sets the property order of the payload.
                foreach (var output in ownOutputs)
                {
                    SymbolicExpression variable = REngineEnvironment.GetSymbol(output.Name);

                    switch (output.Type)
                    {
                        case XMIoT.Framework.Settings.Enums.Types.String:
                            jPayload.Add(output.Name, variable.AsCharacter().First());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Double:
                            jPayload.Add(output.Name, variable.AsNumeric().First());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Boolean:
                            jPayload.Add(output.Name, variable.AsLogical().First());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Integer:
                            jPayload.Add(output.Name, variable.AsInteger().First());
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.DateTime:
                            // ParseExact throws if the script leaves a string that does not match
                            // the pattern written by the suffix lines.
                            jPayload.Add(output.Name, RStringToDateTime(variable.AsCharacter().First()));
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Long:
                            // Long outputs are read as R integers and widened, so they never
                            // exceed the Int32 range.
                            jPayload.Add(output.Name, (long)variable.AsInteger().First());
                            break;
                        default:
                            throw new Exception($"Unexpected output variable type - {output.Type}");
                    }
                }
            }

            this.OnPublish?.Invoke(this, new OnPublishArgs(outArray, OutputEndpoint));
        }

        /// <summary>
        /// Binds one data frame named Input, with a column per parent attribute, and evaluates the
        /// script once. It then reads Input back and turns each row into a payload of own outputs,
        /// so the output row count follows the frame, not the event count.
        /// </summary>
        public void BulkRecieve(JArray events)
        {
            // Each column is a lazy Select over the events, so the delegates run only when
            // CreateDataFrame enumerates them.
            System.Collections.IEnumerable[] ColumnSelect(JArray eventArray)
            {
                var parentOutputs = GetParentAttributes();
                var ret = new System.Collections.IEnumerable[parentOutputs.Count];

                for (int i = 0; i < parentOutputs.Count; i++)
                {
                    switch (parentOutputs[i].Type)
                    {
                        case XMIoT.Framework.Settings.Enums.Types.String:
                            ret[i] = eventArray.Select((Func<JToken, string>)delegates[parentOutputs[i].Name]);
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Double:
                            ret[i] = eventArray.Select((Func<JToken, double>)delegates[parentOutputs[i].Name]);
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Boolean:
                            ret[i] = eventArray.Select((Func<JToken, bool>)delegates[parentOutputs[i].Name]);
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.DateTime:
                            ret[i] = eventArray.Select((Func<JToken, string>)delegates[parentOutputs[i].Name]);
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Integer:
                            ret[i] = eventArray.Select((Func<JToken, int>)delegates[parentOutputs[i].Name]);
                            break;
                        case XMIoT.Framework.Settings.Enums.Types.Long:
                            // Uses Func<JToken, int> because the Long delegate built in Create
                            // already narrows values to int.
                            ret[i] = eventArray.Select((Func<JToken, int>)delegates[parentOutputs[i].Name]);
                            break;
                        // A skipped type leaves ret[i] null.
                        default:
                            continue;
                    }
                }

                return ret;
            }

            System.Collections.IEnumerable[] columnsData = ColumnSelect(events);

            DataFrame inputeFrame = null;

            // Because extraction is lazy, bad event values fail here and surface wrapped as "Could
            // not save input".
            try
            {
                inputeFrame = REngineEnvironment.Engine.CreateDataFrame(
                    columnsData,
                    this.bulkColumnNames);

                REngineEnvironment.SetSymbol(InputEndpoint, inputeFrame);
            }
            catch (Exception ex)
            {
                throw new Exception("Could not save input", ex);
            }

            // Script errors are thrown from this call unwrapped.
            REngineEnvironment.Engine.Evaluate(this.Script);

            try
            {
                // Reads back the same "Input" symbol, so output columns are expected to be added
                // to that frame by the script.
                var outputFrame = REngineEnvironment.GetSymbol(InputEndpoint).AsDataFrame();

                int length = outputFrame.RowCount;
                JArray outputArray = new JArray();

                for (int i = 0; i < length; i++)
                {
                    DataFrameRow row = outputFrame.GetRow(i);
                    JObject obj = new JObject();
                    foreach (var output in ownOutputs)
                    {
                        if (output.Type == XMIoT.Framework.Settings.Enums.Types.Long)
                        {
                            // R integer columns come back boxed as int, so the value is unboxed as
                            // int before widening to long.
                            obj.Add(new JProperty(output.Name, (long)(int)row[output.Name]));
                        }
                        else if (output.Type == XMIoT.Framework.Settings.Enums.Types.DateTime)
                        {
                            // The suffix lines have already formatted this column, so it is parsed
                            // with the exact pattern.
                            obj.Add(new JProperty(output.Name, RStringToDateTime((string)row[output.Name])));
                        }
                        else
                        {
                            // Other values are passed as object and wrapped by JProperty as they
                            // come from the row.
                            obj.Add(new JProperty(output.Name, row[output.Name]));
                        }
                    }
                    outputArray.Add(obj);
                }


                // Publishing sits inside the try, so an exception from an OnPublish handler is
                // also wrapped as "Could not fetch input".
                this.OnPublish?.Invoke(this, new OnPublishArgs(outputArray, OutputEndpoint));
            }
            catch (Exception ex)
            {
                throw new Exception("Could not fetch input", ex);
            }
        }

        /// <summary>
        /// Fractional seconds are dropped, so a value sent through R and back loses sub-second
        /// precision.
        /// </summary>
        internal static string DateTimeToRString(DateTime input)
        {
            return input.ToString("yyyy-MM-dd HH:mm:ss");
        }

        /// <summary>
        /// Parses with the invariant culture; with no styles given, the resulting DateTime has Kind
        /// Unspecified.
        /// </summary>
        internal static DateTime RStringToDateTime(string output)
        {
            return DateTime.ParseExact(output, "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Does nothing; all setup happens in Create.
        /// </summary>
        public void Start()
        {

        }

        /// <summary>
        /// The parameters are not used. The error and the warning exclude each other, so at most
        /// one message returns, numbered 1.
        /// </summary>
        public string[] Validate(IDictionary<string, string> parameters)
        {
            var outputList = new List<string>();

            IEnumerable<AttributeLocal> rscriptParentOutputs = null;
            try
            {
                rscriptParentOutputs = GetParentAttributes();
            }
            catch (Exception)
            {
                outputList.Add($"Error {outputList.Count + 1}: Failed getting upstream outputs.");
            }
            if (rscriptParentOutputs != null)
            {
                if (rscriptParentOutputs.Any(a => a.Type == Types.Long))
                {
                    outputList.Add($"Warning {outputList.Count + 1}: Insertion of Long variables into R language is not advised as large numbers may be truncated.");
                }
            }

            return outputList.ToArray();
        }
    }
}
