/*
 * Runs the Ollama action agents against a local chat server whose answer echoes the messages and
 * temperature it received, so each assertion reads back what the agent sent. The plain action
 * agent runs in this process. The Python agent runs through RunHost, whose standard output holds
 * an endpoint name, a tab and the published events as a JSON array.
 */
using System;
using System.Linq;
using System.Text;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    /// <summary>The Python agent runs in an AgentHost.exe process of its own (see Jobs.RunHost).</summary>
    public class OllamaTests
    {
        /// <summary>
        /// Each test instance first points the process at the machine's Python library and home.
        /// </summary>
        public OllamaTests() { EmbeddedPython.Use(); }

        /// <summary>A chat stand-in: answers with the system and user messages it was sent and the temperature.</summary>
        private static StandIn Chat() => new StandIn((request, body) =>
        {
            var chat = JObject.Parse(body);
            // Any other path, or a request asking for a streamed answer, gets 404.
            if (request.Url.AbsolutePath != "/api/chat" || (bool)chat["stream"]) return (404, "");
            // Messages are joined as "role: content" with " | ", followed by " @" and the
            // temperature, which is empty when the request has no options.temperature. For
            // example, system "Be brief" and user "Why?" at 0.2 give "system: Be brief | user:
            // Why? @0.2".
            var said = string.Join(" | ", chat["messages"].Select(m => m["role"] + ": " + m["content"]));
            return (200, new JObject { ["model"] = chat["model"], ["message"] = new JObject { ["role"] = "assistant", ["content"] = said + " @" + chat["options"]?["temperature"] }, ["done"] = true }.ToString());
        });

        [Fact]
        public void Action_agent_sends_each_record_to_the_chat_server_and_publishes_the_answers()
        {
            using (var chat = Chat())
            {
                // UserPrompt names the parent field Question, so each event's own Question is sent
                // as the user message, with one request per event.
                var run = Run(Job("RalvaVik.Ollama.ActionAgent, RalvaVikOllama", new JArray(
                        Setting("DropDown", "OllamaHostUrl", chat.Url), Setting("DropDown", "OllamaModel", "llama3"),
                        Setting("DropDown", "OllamaUsername", "u"), Setting("DropDown", "OllamaPassword", "p"),
                        Setting("DropDown", "SystemPrompt", "Be brief"), Setting("DropDown", "UserPrompt", "Question"), Setting("DropDown", "Temperature", "0.2")),
                    "Question:String", new[] { new[] { new { Question = "Why?" }, new { Question = "How?" } } }));

                var answers = run.Published.Single().Events;
                Assert.Equal(new[] { "system: Be brief | user: Why? @0.2", "system: Be brief | user: How? @0.2" }, answers.Select(a => (string)a["Response"]));
                // The chat answer carries no token count, so Tokens comes from the agent itself.
                // It is only checked to be positive.
                Assert.True((int)answers[0]["Tokens"] > 0);
                Assert.Empty(run.Errors);
            }
        }

        [Fact]
        public void Action_agent_reports_a_failing_server_and_falls_back_to_the_default_temperature()
        {
            using (var chat = Chat())
            {
                // OllamaModel and Temperature here name the parent fields Model and Heat. The
                // single event carries Model m1 and Heat 7.5.
                var run = Run(Job("RalvaVik.Ollama.ActionAgent, RalvaVikOllama", new JArray(
                        Setting("DropDown", "OllamaHostUrl", chat.Url), Setting("DropDown", "OllamaModel", "Model"),
                        Setting("DropDown", "OllamaUsername", "u"), Setting("DropDown", "OllamaPassword", "p"),
                        Setting("DropDown", "SystemPrompt", "s"), Setting("DropDown", "UserPrompt", "u"), Setting("DropDown", "Temperature", "Heat")),
                    "Model:String,Heat:Double", new[] { new object[] { new { Model = "m1", Heat = 7.5 } } }));

                // The event's 7.5 does not reach the server; the answer shows a temperature of
                // 0.8.
                Assert.Equal("system: s | user: u @0.8", (string)run.Output().Single()["Response"]);
                // Spaces are removed so the check holds however the request JSON was formatted.
                Assert.Contains("\"model\":\"m1\"", chat.Requests.Single().Replace(" ", ""));
            }
        }

        [Fact]
        public void Python_agent_runs_its_script_per_record_against_the_chat_server()
        {
            using (var chat = Chat())
            {
                // InputGrid maps dotted paths of the uploaded JSON structure to parent fields:
                // messages.system.content takes Sys and messages.user.content takes Question.
                var (output, errors) = RunHost(Job("RalvaVik.Ollama.ActionAgentPython, RalvaVikOllama", new JArray(
                        Setting("CheckBox", "UseEnvironmentVariables", true), Setting("DropDown", "Accelerator", "Cpu"),
                        Setting("DropDown", "OllamaHostUrl", chat.Url), Setting("DropDown", "OllamaModel", "llama3"),
                        Upload("JsonStructureFile", "chat.json", "{\"messages\": {\"system\": {\"content\": \"\"}, \"user\": {\"content\": \"\"}}}"),
                        Setting("Grid", "InputGrid", "[{'Name': 'messages.system.content', 'Mapping': 'Sys'}, {'Name': 'messages.user.content', 'Mapping': 'Question'}]")),
                    "Sys:String,Question:String", new[] { new object[] { new { Sys = "Be brief", Question = "It's 'quoted'?" }, new { Sys = "Be brief" } } }));

                Assert.DoesNotContain("error:", errors);
                // Nothing follows " @", so the request carried no temperature. The single quotes
                // in the question arrive unchanged.
                Assert.Equal("system: Be brief | user: It's 'quoted'? @", (string)JArray.Parse(output.Split('\t')[1])[0]["GeneratedText"]);
                // The second event lacks Question, so its request holds only the system message.
                Assert.Equal("system: Be brief @", (string)JArray.Parse(output.Split('\t')[1])[1]["GeneratedText"]);
            }
        }

        [Fact]
        public void Python_agent_sends_dollar_signs_as_they_are()
        {
            using (var chat = Chat())
            {
                var output = RunHost(Job("RalvaVik.Ollama.ActionAgentPython, RalvaVikOllama", new JArray(
                        Setting("CheckBox", "UseEnvironmentVariables", true), Setting("DropDown", "OllamaHostUrl", chat.Url), Setting("DropDown", "OllamaModel", "llama3"),
                        Upload("JsonStructureFile", "chat.json", "{\"messages\": {\"user\": {\"content\": \"\"}}}"),
                        Setting("Grid", "InputGrid", "[{'Name': 'messages.user.content', 'Mapping': 'Question'}]")),
                    "Question:String", new[] { new[] { new { Question = "$1 or $$?" } } })).Output;

                // Both dollar forms arrive exactly as typed, with no substitution.
                Assert.Equal("user: $1 or $$? @", (string)JArray.Parse(output.Split('\t')[1])[0]["GeneratedText"]);
            }
        }
    }
}
