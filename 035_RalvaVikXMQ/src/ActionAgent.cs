/*
 * Takes JSON event arrays on its input, passes them as text to AgentLogic, then republishes the
 * same events on the flow-through endpoint. That endpoint's attributes are requested from the
 * parent through an event; other endpoints defer to the base class.
 */
using NetMQ.Sockets;
using System;
using System.Collections.Generic;
using XMIoT.Framework;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Bogus;
using NetMQ;
using Attribute = XMIoT.Framework.Attribute;

namespace RalvaVik.XMQ
{
	public class ActionAgent : BaseAgent, IReceivingAgent
	{
		public  const string InputEndpoint = "Input";
        public const string SubscriptionOutputEndpoint = "Subscription";
        public const string StreamOutputEndpoint = "FlowThrough";

		public event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;

        public ActionAgent() : base(SubscriptionOutputEndpoint)
		{
		}

		private IEnumerable<Attribute> GetParentAttributes()
		{
			var e = new OnRequestParentOutputAttributesArgs(UniqueId, InputEndpoint);
			// Only a handler can fill ParentOutputs; with none attached, the args object's own
			// default value is returned.
			OnRequestParentOutputAttributes?.Invoke(this, e);
			return e.ParentOutputs;
		}
		public IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters)
		{
            return Array.Empty<Attribute>();
		}
		public override IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
		{
			if (endpoint == StreamOutputEndpoint)
				return GetParentAttributes();
			return base.GetOutputAttributes(endpoint, parameters);
		}

        public void Receive(string endpointName, Newtonsoft.Json.Linq.JArray events)
		{
			AgentLogic.Receive(events.ToString());

			// Runs after AgentLogic.Receive, so an exception there stops the events from being
			// forwarded.
			Publish(new OnPublishArgs(events, StreamOutputEndpoint));
		}
	}
}
