/*
 * Runs the OpenAI assistant agent in a separate host against a local server that imitates the
 * threads, messages and runs calls. The server keeps every thread's user messages and the last
 * assistant id across requests, so each answer shows how many messages its thread holds. A count
 * that keeps rising across batches therefore proves that one thread was reused. The last test
 * calls the agent's attribute methods directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    /// <summary>The agent runs in an AgentHost.exe process of its own (see Jobs.RunHost), pointed at the stand-in by OPENAI_BASE_URL.</summary>
    public class OpenAIAssistantTests
    {
        /// <summary>
        /// Sets the Python library and home paths before each test, since the host process inherits
        /// this environment.
        /// </summary>
        public OpenAIAssistantTests() { EmbeddedPython.Use(); }

        /// <summary>An assistants stand-in: threads keep the user messages they are sent, and each run
        /// answers "assistant heard: last message (count)".</summary>
        private static StandIn Assistants()
        {
            // Thread state lives in this closure, so it lasts as long as one server and is shared
            // by every request that server answers.
            var threads = new Dictionary<string, List<string>>();
            string assistant = null;
            return new StandIn((request, body) =>
            {
                // Every call must carry the key sk-test as a bearer token; anything else gets 401.
                if (request.Headers["Authorization"] != "Bearer sk-test") return (401, "{}");
                // Paths start with /v1, which comes from OPENAI_BASE_URL. So "/v1/threads" splits
                // into three parts, while "/v1/threads/thread_1/messages" has the thread id at
                // index 3 and the collection at index 4.
                var parts = request.Url.AbsolutePath.Split('/');
                // New threads are numbered from the count, so the first one is thread_1.
                if (request.HttpMethod == "POST" && parts.Length == 3) { threads["thread_" + (threads.Count + 1)] = new List<string>(); return (200, ("{'id': 'thread_" + threads.Count + "'}").Replace('\'', '"')); }
                var thread = threads[parts[3]];
                if (request.HttpMethod == "POST" && parts[4] == "messages") { thread.Add((string)JObject.Parse(body)["content"]); return (200, ("{'id': 'msg'}").Replace('\'', '"')); }
                // Starting a run records the assistant id and reports queued. Any later non-POST
                // call under runs reports completed.
                if (request.HttpMethod == "POST" && parts[4] == "runs") { assistant = (string)JObject.Parse(body)["assistant_id"]; return (200, ("{'id': 'run_1', 'status': 'queued'}").Replace('\'', '"')); }
                if (parts[4] == "runs") return (200, ("{'id': 'run_1', 'status': 'completed'}").Replace('\'', '"'));
                // Any other call lists the messages and gets one assistant reply, for example
                // "asst_1 heard: Hi (1)" after the first message.
                var answer = assistant + " heard: " + thread.Last() + " (" + thread.Count + ")";
                return (200, new JObject { ["data"] = new JArray(new JObject { ["role"] = "assistant", ["content"] = new JArray(new JObject { ["type"] = "text", ["text"] = new JObject { ["value"] = answer } }) }) }.ToString());
            });
        }

        [Fact]
        public void Runs_the_assistant_script_per_record_and_keeps_the_thread()
        {
            using (var service = Assistants())
            {
                // PersistThread keeps one thread for the whole job, so the counts run from 1 to 4
                // over the two batches. The second batch's last event is empty, yet a message is
                // still added. That gives "heard:  (4)", and the output row has no Q.
                var (output, errors) = RunHost(Job("RalvaVik.OpenAIAssistant.ActionAgent, RalvaVikOpenAIAssistant", new JArray(
                        Setting("CheckBox", "UseEnvironmentVariables", true), Setting("DropDown", "Accelerator", "Cpu"),
                        Setting("TextBox", "OpenApiKey", "sk-test"), Setting("TextBox", "AssistantId", "asst_1"),
                        Setting("DropDown", "UserInput", "Q"), Setting("CheckBox", "PersistThread", true)),
                    "Q:String", new[] { new object[] { new { Q = "Hi" }, new { Q = "Again" } }, new object[] { new { Q = "More" }, new { } } }), "OPENAI_BASE_URL", service.Url + "v1");

                // Standard error must stay empty; the refused-key test shows that the host writes
                // errors there.
                Assert.Equal("", errors);
                Assert.Equal("Output\t[{\"Q\":\"Hi\",\"AssistantMessage\":\"asst_1 heard: Hi (1)\"},{\"Q\":\"Again\",\"AssistantMessage\":\"asst_1 heard: Again (2)\"}]\n" +
                    "Output\t[{\"Q\":\"More\",\"AssistantMessage\":\"asst_1 heard: More (3)\"},{\"AssistantMessage\":\"asst_1 heard:  (4)\"}]\n", output);
            }
        }

        [Fact]
        public void A_refused_key_is_reported_as_an_error()
        {
            using (var service = Assistants())
            {
                var (output, errors) = RunHost(Job("RalvaVik.OpenAIAssistant.ActionAgent, RalvaVikOpenAIAssistant", new JArray(
                        Setting("CheckBox", "UseEnvironmentVariables", true), Setting("TextBox", "OpenApiKey", "wrong"),
                        Setting("TextBox", "AssistantId", "asst_1"), Setting("DropDown", "UserInput", "Q")),
                    "Q:String", new[] { new[] { new { Q = "Hi" } } }), "OPENAI_BASE_URL", service.Url + "v1");

                Assert.Equal("", output);
                // The refused call ends the job with nothing published and the error written to
                // standard error.
                Assert.StartsWith("error: Receive: HTTP Error 401", errors);
            }
        }

        [Fact]
        public void Asking_for_the_outputs_twice_adds_the_answer_column_once()
        {
            // The agent is created directly, and the event handler supplies its parent outputs as
            // a single String field Q.
            var agent = new RalvaVik.OpenAIAssistant.ActionAgent();
            agent.OnRequestParentOutputAttributes += (s, e) => e.ParentOutputs = new[] { new XMIoT.Framework.Attribute("Q", XMIoT.Framework.Settings.Enums.Types.String) };
            // This first call exists so the second one can show that repeating it does not add
            // AssistantMessage again.
            agent.GetOutputAttributes("Output", new Dictionary<string, string>());

            Assert.Equal(new[] { "Q", "AssistantMessage" }, agent.GetOutputAttributes("Output", new Dictionary<string, string>()).Select(a => a.Name));
            Assert.Equal(new[] { "Q" }, agent.GetInputAttributes("Input", new Dictionary<string, string>()).Select(a => a.Name));
        }
    }
}
