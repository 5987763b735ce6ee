// Stands in for XMIoT.Framework: the agent interfaces, Configuration, Attribute and the event
// arguments the host passes to its agents.
using System;
using System.Collections.Generic;
using Newtonsoft.Json.Linq;
using XMIoT.Framework.Settings.Enums;

namespace XMIoT.Framework
{
    public interface IAgent
    {
        long UniqueId { get; set; }
        event EventHandler<OnPublishArgs> OnPublish;
        event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
        void Create(Configuration configuration);
        void Start();
        void Destroy();
        string[] Validate(IDictionary<string, string> parameters);
        IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters);
        string GetConfigurationTemplate(string template, IDictionary<string, string> parameters);
    }

    public interface IReceivingAgent
    {
        event EventHandler<OnRequestParentOutputAttributesArgs> OnRequestParentOutputAttributes;
        void Receive(string endpointName, JArray events);
        IEnumerable<Attribute> GetInputAttributes(string endpoint, IDictionary<string, string> parameters);
    }

    public interface IMapAndReceiveAgent
    {
        void Receive(string endpointName, JArray events, JArray mappedEvents);
    }

    public interface IPollingAgent
    {
        void Poll();
    }

    public interface IPublishesError
    {
        event EventHandler<OnErrorArgs> OnPublishError;
    }

    public interface IUsesVariable
    {
        event EventHandler<OnVariableRequestArgs> OnVariableRequest;
    }

    public class Endpoint
    {
        public Endpoint(string name) { Name = name; }
        public string Name { get; }
    }

    public class Configuration
    {
        public IDictionary<string, string> Parameters { get; set; } = new Dictionary<string, string>();
        public List<Endpoint> InputEndpoints { get; set; } = new List<Endpoint>();

        /// <summary>A key that is not set reads as null.</summary>
        public string this[string key]
        {
            get { return key != null && Parameters != null && Parameters.TryGetValue(key, out var v) ? v : null; }
        }
    }

    public class Attribute
    {
        public Attribute(string name, Types type) { Name = name; Type = type; }
        public string Name { get; set; }
        public Types Type { get; set; }
    }

    public class OnPublishArgs : EventArgs
    {
        public OnPublishArgs(JArray events, string endpoint) { Events = events; Endpoint = endpoint; }
        public JArray Events { get; }
        public string Endpoint { get; }
    }

    public class OnDecryptRequestArgs : EventArgs
    {
        public OnDecryptRequestArgs(string value) { Value = value; DecryptedValue = value; }
        public string Value { get; }
        public string DecryptedValue { get; set; }
    }

    public class OnRequestParentOutputAttributesArgs : EventArgs
    {
        public OnRequestParentOutputAttributesArgs(long uniqueId, string endpoint) { UniqueId = uniqueId; Endpoint = endpoint; }
        public long UniqueId { get; }
        public string Endpoint { get; }
        public IEnumerable<Attribute> ParentOutputs { get; set; } = new Attribute[0];
    }

    public class OnErrorArgs : EventArgs
    {
        public OnErrorArgs(long id, DateTime timestamp, string source, string message, string detail, JArray events = null)
        {
            Id = id; Timestamp = timestamp; Source = source; Message = message; Detail = detail; Events = events;
        }
        public long Id { get; }
        public DateTime Timestamp { get; }
        public string Source { get; }
        public string Message { get; }
        public string Detail { get; }
        public JArray Events { get; }
    }

    public class OnVariableRequestArgs : EventArgs
    {
        public OnVariableRequestArgs(string name) : this(name, false) { }
        public OnVariableRequestArgs(string name, bool decrypt) { Name = name; Decrypt = decrypt; }
        public string Name { get; }
        public bool Decrypt { get; }
        public string Value { get; set; }
    }
}

namespace XMIoT.Framework.Settings.Enums
{
    /// <summary>Stream field types; the paired names are aliases of one value.</summary>
    public enum Types
    {
        String = 0,
        Double = 1, Number = Double,
        Long = 2, LongInt = Long,
        Int = 3, Integer = Int,
        Bool = 4, Boolean = Bool,
        DateTime = 5, TimeStamp = DateTime,
        Decimal = 6
    }

    public enum TitleStyle { Plain, Shaded }
}

namespace XMIoT.Framework.Helpers
{
    public static class TypeExtensions
    {
        /// <summary>Maps a .NET column type to the stream type; anything else is a string.</summary>
        public static Types GetIoTType(this Type type)
        {
            if (type == typeof(int) || type == typeof(short) || type == typeof(byte)) return Types.Int;
            if (type == typeof(long)) return Types.Long;
            if (type == typeof(double) || type == typeof(float)) return Types.Double;
            if (type == typeof(decimal)) return Types.Decimal;
            if (type == typeof(bool)) return Types.Boolean;
            if (type == typeof(DateTime)) return Types.DateTime;
            return Types.String;
        }
    }
}
