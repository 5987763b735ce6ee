/*
 * Event data for a request to get an automation object: the prog id and flags are fixed at
 * construction, and AutomationObject starts null for a handler to set and the raiser to read back.
 */
using System;

namespace BranoMex.Hydra
{
	class GetAutomationObjectEventArgs : EventArgs
	{
		object automationObject;
		readonly string progId;
		readonly XcpHostGetComAutomationFlag flags;

		public GetAutomationObjectEventArgs(string progId, XcpHostGetComAutomationFlag flags)
		{
			this.progId = progId;
			this.flags = flags;
		}
		
		public object AutomationObject
		{
			get { return automationObject; }
			set { automationObject = value; }
		}
		
		public string ProgId
		{
			get { return progId; }
		}
		
		public XcpHostGetComAutomationFlag Flags
		{
			get { return flags; }
		}
	}
}
