using System;
using System.Collections.Generic;
using System.Linq;
using AgentHost;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    [Collection("Embedded Python"), Trait("Category", "EmbeddedPython")]
    public class OpenAIAssistantTests
    {
        public OpenAIAssistantTests() { EmbeddedPython.Use(); }

        /// <summary>One stand-in serves the whole run: Python reads its address once, at start.</summary>
        internal static readonly Lazy<StandIn> Service = new Lazy<StandIn>(Assistants);

        /// <summary>An assistants stand-in: threads keep the user messages they are sent, and each run
        /// answers "assistant heard: last message (count)".</summary>
        private static StandIn Assistants()
        {
            var threads = new Dictionary<string, List<string>>();
            string assistant = null;
            return new StandIn((request, body) =>
            {
                if (request.Headers["Authorization"] != "Bearer sk-test") return (401, "{}");
                var parts = request.Url.AbsolutePath.Split('/');
                if (request.HttpMethod == "POST" && parts.Length == 3) { threads["thread_" + (threads.Count + 1)] = new List<string>(); return (200, ("{'id': 'thread_" + threads.Count + "'}").Replace('\'', '"')); }
                var thread = threads[parts[3]];
                if (request.HttpMethod == "POST" && parts[4] == "messages") { thread.Add((string)JObject.Parse(body)["content"]); return (200, ("{'id': 'msg'}").Replace('\'', '"')); }
                if (request.HttpMethod == "POST" && parts[4] == "runs") { assistant = (string)JObject.Parse(body)["assistant_id"]; return (200, ("{'id': 'run_1', 'status': 'queued'}").Replace('\'', '"')); }
                if (parts[4] == "runs") return (200, ("{'id': 'run_1', 'status': 'completed'}").Replace('\'', '"'));
                var answer = assistant + " heard: " + thread.Last() + " (" + thread.Count + ")";
                return (200, new JObject { ["data"] = new JArray(new JObject { ["role"] = "assistant", ["content"] = new JArray(new JObject { ["type"] = "text", ["text"] = new JObject { ["value"] = answer } }) }) }.ToString());
            });
        }

        [Fact]
        public void Runs_the_assistant_script_per_record_and_keeps_the_thread()
        {
            {
                var run = new AgentRun(Job("RalvaVik.OpenAIAssistant.ActionAgent, RalvaVikOpenAIAssistant", new JArray(
                        Setting("CheckBox", "UseEnvironmentVariables", true), Setting("DropDown", "Accelerator", "Cpu"),
                        Setting("TextBox", "OpenApiKey", "sk-test"), Setting("TextBox", "AssistantId", "asst_1"),
                        Setting("DropDown", "UserInput", "Q"), Setting("CheckBox", "PersistThread", true)), "Q:String"));
                run.Start();
                run.Receive(JArray.Parse("[{\"Q\": \"Hi\"}]"));
                run.Receive(JArray.Parse("[{\"Q\": \"Again\"}]"));
                run.Stop();

                Assert.Empty(run.Errors);
                Assert.Equal(new[] { "asst_1 heard: Hi (1)", "asst_1 heard: Again (2)" }, run.Output().Select(o => (string)o["AssistantMessage"]));
            }
        }

        [Fact]
        public void A_refused_key_is_reported_as_an_error()
        {
            {
                var run = new AgentRun(Job("RalvaVik.OpenAIAssistant.ActionAgent, RalvaVikOpenAIAssistant", new JArray(
                        Setting("CheckBox", "UseEnvironmentVariables", true), Setting("TextBox", "OpenApiKey", "wrong"),
                        Setting("TextBox", "AssistantId", "asst_1"), Setting("DropDown", "UserInput", "Q")), "Q:String"));
                run.Start();
                run.Receive(JArray.Parse("[{\"Q\": \"Hi\"}]"));

                Assert.Empty(run.Published);
                Assert.Contains("401", run.Errors.Single().Message);
            }
        }
    }
}
