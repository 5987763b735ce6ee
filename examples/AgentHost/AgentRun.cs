using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using XMIoT.Framework;
using XMIoT.Framework.Settings.Enums;

namespace AgentHost
{
    /// <summary>
    /// Runs one agent as the host does: creates it by type name, answers its requests (parent
    /// outputs, variables, decryption), configures it from the values in its JSON settings
    /// template, starts it, passes it event batches or polls it, and collects what it publishes.
    /// A job is JSON: {"Agent": "type, assembly", "UniqueId": 1, "Template": [settings],
    /// "ParentOutputs": [{"Name", "Type"}], "Variables": {name: value}, "Batches": [[events]],
    /// "Polls": n, "PollIntervalMs": ms, "WaitMs": ms}.
    /// </summary>
    public class AgentRun
    {
        private readonly JObject job;
        private IAgent agent;

        public AgentRun(JObject job) { this.job = job; }

        public IDictionary<string, string> Parameters { get; private set; }
        public List<OnPublishArgs> Published { get; } = new List<OnPublishArgs>();
        public List<OnErrorArgs> Errors { get; } = new List<OnErrorArgs>();
        public string[] ValidationMessages { get; private set; }
        public event Action<OnPublishArgs> OnPublish;

        public IEnumerable<XMIoT.Framework.Attribute> ParentOutputs =>
            (job["ParentOutputs"] ?? new JArray()).Select(a => new XMIoT.Framework.Attribute((string)a["Name"], (Types)Enum.Parse(typeof(Types), (string)a["Type"])));

        /// <summary>Starts the agent; an agent whose validation reports a message is not created (false).</summary>
        public bool Start()
        {
            agent = (IAgent)Activator.CreateInstance(Type.GetType((string)job["Agent"], true));
            agent.UniqueId = (long?)job["UniqueId"] ?? 1;
            agent.OnPublish += (s, e) => { lock (Published) Published.Add(e); OnPublish?.Invoke(e); };
            if (agent is IReceivingAgent receiving)
                receiving.OnRequestParentOutputAttributes += (s, e) => e.ParentOutputs = ParentOutputs.ToList();
            if (agent is IUsesVariable usesVariable)
                usesVariable.OnVariableRequest += (s, e) => e.Value = (string)job["Variables"]?[e.Name ?? ""];
            if (agent is IPublishesError publishesError)
                publishesError.OnPublishError += (s, e) => { lock (Errors) Errors.Add(e); };

            Parameters = new Dictionary<string, string>();
            ReadValues((JArray)job["Template"], Parameters);
            ValidationMessages = agent.Validate(Parameters) ?? new string[0];
            foreach (var message in ValidationMessages) Console.Error.WriteLine("validation: " + message);
            if (ValidationMessages.Length > 0) return false;
            var configuration = new Configuration { Parameters = Parameters };
            if (agent is IReceivingAgent) configuration.InputEndpoints.Add(new Endpoint("Input"));
            agent.Create(configuration);
            agent.Start();
            return true;
        }

        /// <summary>The template's setting values as the parameters the host stores.</summary>
        private static void ReadValues(JArray settings, IDictionary<string, string> parameters)
        {
            foreach (JObject setting in settings ?? new JArray())
            {
                if (setting["Settings"] is JArray inner) ReadValues(inner, parameters);
                var value = setting["Value"];
                if (setting["Key"] == null || value == null || value.Type == JTokenType.Null) continue;
                parameters[(string)setting["Key"]] = value.Type == JTokenType.String ? (string)value
                    : value.Type == JTokenType.Boolean ? ((bool)value ? "true" : "false")
                    : value.ToString(Formatting.None);
            }
        }

        public void Receive(JArray events)
        {
            if (agent is IMapAndReceiveAgent mapping)
            {
                // Parent fields go, by position, to the agent's input names.
                var inputs = ((IReceivingAgent)agent).GetInputAttributes("Input", Parameters).ToList();
                var parents = ParentOutputs.ToList();
                var mapped = new JArray(events.Select(e => new JObject(inputs.Select((a, i) => new JProperty(a.Name, e[parents[i].Name])))));
                mapping.Receive("Input", events, mapped);
            }
            else ((IReceivingAgent)agent).Receive("Input", events);
        }

        public void Poll() => ((IPollingAgent)agent).Poll();

        public void Stop() => agent?.Destroy();

        /// <summary>Runs the whole job and returns when it is done; false when the agent was not started.</summary>
        public bool Run()
        {
            if (!Start()) return false;
            foreach (JArray batch in job["Batches"] ?? new JArray()) Receive(batch);
            for (int i = 0; i < ((int?)job["Polls"] ?? 0); i++)
            {
                if (i > 0) Thread.Sleep((int?)job["PollIntervalMs"] ?? 0);
                Poll();
            }
            Thread.Sleep((int?)job["WaitMs"] ?? 0);
            Stop();
            return true;
        }

        /// <summary>AgentHost job.json: prints each publish as "endpoint&lt;TAB&gt;events" and each error on stderr.</summary>
        public static int Main(string[] args)
        {
            if (args.Length != 1)
            {
                Console.Error.WriteLine("usage: AgentHost.exe job.json");
                return 2;
            }
            var run = new AgentRun(JObject.Parse(File.ReadAllText(args[0])));
            run.OnPublish += e => Console.WriteLine(e.Endpoint + "\t" + e.Events.ToString(Formatting.None));
            if (!run.Run()) return 1;
            foreach (var error in run.Errors) Console.Error.WriteLine("error: " + error.Source + ": " + error.Message + " " + error.Detail);
            return 0;
        }
    }
}
