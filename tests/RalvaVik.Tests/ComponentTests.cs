/*
 * For each listed agent type, creates the agent from its assembly-qualified name. Receiving agents
 * are given a single Double parent attribute, Speed. Each agent fills, with no current values, the
 * template that Jobs.Component returns for the type's name. The filled template, once parsed, must
 * list the same setting keys in the same order as the shipped one. So an agent may neither drop
 * nor add a setting.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;
using XMIoT.Framework;
using Xunit;
using static RalvaVik.Tests.Jobs;

namespace RalvaVik.Tests
{
    public class ComponentTests
    {
        /// <summary>The designer's step: the agent fills in its shipped template, which must hold every setting the agent looks up.</summary>
        [Theory]
        [InlineData("RalvaVik.AzureAIDI.ActionAgent, RalvaVikAzureAIDI")]
        [InlineData("RalvaVik.Filter.Filter, RalvaVikFilter")]
        [InlineData("RalvaVik.MLFlow.MLFlowActionAgent, RalvaVikMLFlow")]
        [InlineData("RalvaVik.Ollama.ActionAgent, RalvaVikOllama")]
        [InlineData("RalvaVik.Ollama.ActionAgentPython, RalvaVikOllama")]
        [InlineData("RalvaVik.OpenAIAssistant.ActionAgent, RalvaVikOpenAIAssistant")]
        [InlineData("RalvaVik.Python.ActionAgent, RalvaVikPython")]
        [InlineData("RalvaVik.Python.Listener, RalvaVikPython")]
        [InlineData("RalvaVik.RestApi.ActionAgent, RalvaVikRestApi")]
        [InlineData("RalvaVik.RestApi.ContextProvider, RalvaVikRestApi")]
        [InlineData("RalvaVik.RScriptAgent.ActionAgent, RalvaVikRScriptAgent")]
        [InlineData("RalvaVik.XMQ.ActionAgent, RalvaVikXMQ")]
        [InlineData("RalvaVik.XMQ.Listener, RalvaVikXMQ")]
        public void Each_agent_fills_in_its_shipped_template(string agentType)
        {
            // With throwOnError set, a type or assembly that cannot be loaded fails that row at
            // once.
            var agent = (IAgent)Activator.CreateInstance(Type.GetType(agentType, true));
            if (agent is IReceivingAgent receiving)
                receiving.OnRequestParentOutputAttributes += (s, e) => e.ParentOutputs = new List<XMIoT.Framework.Attribute> { new XMIoT.Framework.Attribute("Speed", XMIoT.Framework.Settings.Enums.Types.Double) };
            // Component receives the type name without its assembly part.
            var template = Component(agentType.Split(',')[0]);

            var filled = XMIoT.Framework.Settings.Settings.Parse(agent.GetConfigurationTemplate(template, new Dictionary<string, string>()));

            Assert.Equal(JArray.Parse(template).Select(s => (string)s["Key"]), filled.Select(s => s.Key));
        }
    }
}
