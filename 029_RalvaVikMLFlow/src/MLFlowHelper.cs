/*
 * Turns a JSON array of schema items into framework attributes, keeping the schema's order.
 * ReadSchema checks each item and maps its type string through GetFrameworkTypeStrict, which
 * throws on any unlisted type, so one bad item aborts the whole read.
 */
using System;
using Newtonsoft.Json.Linq;
using System.Collections.Generic;
using XMIoT.Framework;
using XMIoT.Framework.Settings.Enums;
using System.Linq;

namespace RalvaVik.MLFlow
{
    internal static class MLFlowHelper
    {
        public static List<XMIoT.Framework.Attribute> ReadSchema(JArray schema)
        {
            var attributes = new List<XMIoT.Framework.Attribute>();

            foreach (var schemaItem in schema)
            {
                var o = (JObject)schemaItem;

                var type = o["type"].Value<string>();
                // A missing name becomes null, so the blank-name check below rejects the item.
                var name = o.ContainsKey("name") ? o["name"].Value<string>() : null;

                if (type == "tensor")
                    throw new Exception("Tensor schema cannot be parsed.");

                if (string.IsNullOrWhiteSpace(name)) throw new Exception("Schema object has no name.");
                // Each item is checked against all earlier ones, so any repeated name fails the
                // whole schema.
                if (attributes.Any(a => a.Name == name)) throw new Exception("Schema has two identically-named items.");

                attributes.Add(new XMIoT.Framework.Attribute(name, GetFrameworkTypeStrict(type)));
            }

            return attributes;
        }

        public static Types GetFrameworkTypeStrict(string type)
        {
            switch (type)
            {
                case "string": return Types.String;
                case "long": return Types.Long;
                // Both double and float map to the framework's Double type.
                case "double":
                case "float": return Types.Double;
                case "boolean": return Types.Bool;
                case "datetime": return Types.DateTime;
                case "integer": return Types.Int;
            }
            throw new Exception("Unable to handle schema type of " + type);
        }
    }
}
