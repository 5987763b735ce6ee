/*
 * Tests for the XMQ agents, each run through AgentRun from a job built by Agent. One test starts a
 * listener and an action agent on the same free loopback address. It resends a batch until the
 * listener reports a message, then checks that message's identity, action and data, and what the
 * sender passes on. Another test fills the port with a plain TCP listener, queues many batches and
 * checks that Stop, run on its own thread, returns within ten seconds. The rest run the host on a
 * job with an empty identity, and call Validate and GetConfigurationTemplate directly on a
 * Listener.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using AgentHost;
using Newtonsoft.Json.Linq;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    public class XmqTests
    {
        /// <summary>
        /// Only the agent type, identity, address and subscriptions differ between callers. Every
        /// agent gets the same three settings and the same "Reading:Double" argument to Job.
        /// </summary>
        private static AgentRun Agent(string type, string identity, string address, string subscriptions) =>
            new AgentRun(Job("RalvaVik.XMQ." + type + ", RalvaVikXMQ", new JArray(
                Setting("TextBox", "zMQIdentity", identity),
                Setting("TextBox", "zMQAddress", address),
                Setting("TokenBox", "zMQSubscriptions", subscriptions)), "Reading:Double"));

        [Fact]
        public void Two_agents_exchange_messages_through_the_one_that_binds_as_broker()
        {
            // Both agents are given this one address, so they can only reach each other through
            // it.
            var address = "tcp://127.0.0.1:" + FreePort();
            // The listener subscribes to "sender", which is the identity given to the second
            // agent. The sender's own subscription list is empty.
            var listener = Agent("Listener", "listener", address, "sender");
            var sender = Agent("ActionAgent", "sender", address, "");
            listener.Start();
            sender.Start();
            try
            {
                var batch = JArray.Parse("[{\"Reading\": 4.5}]");
                var clock = Stopwatch.StartNew();
                // Messages sent before the two agents are connected may be lost, so the batch is
                // resent every 200 ms until the listener has output. If 15 seconds pass with no
                // output, First() below throws on the empty sequence and the test fails there.
                while (listener.Output().Count == 0 && clock.Elapsed < TimeSpan.FromSeconds(15))
                {
                    sender.Receive(batch);
                    Thread.Sleep(200);
                }

                var received = (JObject)listener.Output().First();
                Assert.Equal("sender", (string)received["Identity"]);
                Assert.Equal("MSG", (string)received["Action"]);
                // Data arrives as a JSON string, so it is parsed back before the deep comparison
                // with the batch.
                Assert.True(JToken.DeepEquals(batch, JArray.Parse((string)received["Data"])));
                // The sender's FlowThrough output is accepted either as the whole array or as its
                // first element.
                Assert.True(JToken.DeepEquals(batch, sender.Output("FlowThrough").First()) || JToken.DeepEquals(batch[0], sender.Output("FlowThrough").First()));
            }
            finally
            {
                // Both agents are stopped even when an assertion above fails.
                sender.Stop();
                listener.Stop();
            }
        }

        [Fact]
        public void Stopping_an_agent_returns_while_no_broker_can_be_reached()
        {
            // A plain TCP listener holds the port, so the agent cannot bind as broker and what it
            // sends stays queued towards a peer that never answers.
            var holder = new TcpListener(IPAddress.Loopback, 0);
            // Port 0 lets the system choose a free port, which LocalEndpoint reports below.
            holder.Start();
            try
            {
                var sender = Agent("ActionAgent", "sender", "tcp://127.0.0.1:" + ((IPEndPoint)holder.LocalEndpoint).Port, "");
                sender.Start();
                var batch = JArray.Parse("[{\"Reading\": 4.5}]");
                // 1500 sends build up a backlog, and the second's pause gives the agent time to
                // try to deliver it before Stop is called.
                for (var i = 0; i < 1500; i++) sender.Receive(batch);
                Thread.Sleep(1000);

                // Stop runs on a background thread, so a hang shows up as Join's timeout instead
                // of blocking the test, and a stuck thread does not keep the process alive.
                var stop = new Thread(() => sender.Stop()) { IsBackground = true };
                stop.Start();

                Assert.True(stop.Join(TimeSpan.FromSeconds(10)));
            }
            finally
            {
                holder.Stop();
            }
        }

        [Fact]
        public void The_host_prints_what_validation_reports_and_starts_no_agent()
        {
            // The job has only identity and address, with the identity empty, so validation has
            // something to report.
            var (output, errors) = RunHost(Job("RalvaVik.XMQ.Listener, RalvaVikXMQ", new JArray(
                Setting("TextBox", "zMQIdentity", ""),
                Setting("TextBox", "zMQAddress", "tcp://127.0.0.1:" + FreePort()))));

            // The report must carry the "Error 1:" numbering and must not include exception text.
            Assert.Contains("validation: Error 1: Identity must not be empty.", errors);
            Assert.DoesNotContain("Exception", errors);
            Assert.Empty(output);
        }

        [Fact]
        public void Validate_rejects_a_server_key_that_is_no_curve_key_pair()
        {
            var agent = new RalvaVik.XMQ.Listener();
            var errors = agent.Validate(new Dictionary<string, string>
            {
                ["zMQIdentity"] = "a", ["zMQAddress"] = "tcp://127.0.0.1:1", ["UseAuth"] = "true",
                ["CurveServerKey"] = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("{\"public\":\"x\",\"private\":\"y\"}"))
            });

            // Assert.Single checks there is exactly one error and returns it for the text
            // comparison.
            Assert.Equal("Error 1: Server Key is not valid. Please generate and save another key.", Assert.Single(errors));
        }

        [Fact]
        public void Template_generates_a_key_that_validates()
        {
            var agent = new RalvaVik.XMQ.Listener();

            // With UseAuth and GenerateKeyButton set, the template is expected to hold a generated
            // key in GenerateKeyBox. The template is parsed back with Settings.Parse to read it.
            var settings = XMIoT.Framework.Settings.Settings.Parse(agent.GetConfigurationTemplate(Component("RalvaVik.XMQ.Listener"), new Dictionary<string, string> { ["UseAuth"] = "true", ["GenerateKeyButton"] = "true" }));
            var key = settings.Find<XMIoT.Framework.Settings.TextBox>("GenerateKeyBox").Value;

            Assert.False(string.IsNullOrEmpty(settings.Find<XMIoT.Framework.Settings.TextBox>("zMQIdentity").Value));
            Assert.Equal("tcp://127.0.0.1:5555", settings.Find<XMIoT.Framework.Settings.TextBox>("zMQAddress").Value);
            // Round trip: the key the template generated, passed back as CurveServerKey, must give
            // no errors.
            Assert.Empty(agent.Validate(new Dictionary<string, string> { ["zMQIdentity"] = "a", ["zMQAddress"] = "tcp://127.0.0.1:1", ["UseAuth"] = "true", ["CurveServerKey"] = key }));
        }
    }
}
