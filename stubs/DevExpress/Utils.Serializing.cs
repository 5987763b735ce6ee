// Stand-in for DevExpress.Utils.Serializing.XmlXtraSerializer (the suite's settings serializer): writes an
// object's public read/write properties, and those of its nested option objects, as XML and reads them back.
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Xml.Linq;

namespace DevExpress.Utils.Serializing
{
    public partial class XmlXtraSerializer
    {
        public bool SerializeObject(object obj, Stream stream, string appName)
        {
            new XDocument(Write(obj, appName, 0)).Save(stream);
            return true;
        }

        public void DeserializeObject(object obj, Stream stream, string appName)
        {
            var root = XDocument.Load(stream).Root;
            if (root != null && root.Name.LocalName == appName) Read(obj, root, 0);
        }

        static XElement Write(object obj, string name, int depth)
        {
            var e = new XElement(name);
            foreach (var p in obj.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (p.GetIndexParameters().Length > 0) continue;
                var value = p.GetValue(obj);
                if (value == null) continue;
                var conv = TypeDescriptor.GetConverter(p.PropertyType);
                // This stub writes every public read/write property that has a string converter,
                // and nests read-only objects up to three levels below the root. DevExpress writes
                // only the properties marked for Xtra serialization.
                if (p.CanWrite && conv.CanConvertTo(typeof(string)) && conv.CanConvertFrom(typeof(string)))
                    e.Add(new XElement(p.Name, conv.ConvertToInvariantString(value)));
                else if (!p.CanWrite && p.PropertyType.IsClass && p.PropertyType != typeof(string) && depth < 3)
                    e.Add(Write(value, p.Name, depth + 1));
            }
            return e;
        }

        static void Read(object obj, XElement e, int depth)
        {
            foreach (var child in e.Elements())
            {
                var p = obj.GetType().GetProperty(child.Name.LocalName, BindingFlags.Public | BindingFlags.Instance);
                if (p == null || p.GetIndexParameters().Length > 0) continue;
                if (p.CanWrite && !child.HasElements)
                {
                    var conv = TypeDescriptor.GetConverter(p.PropertyType);
                    if (conv.CanConvertFrom(typeof(string))) p.SetValue(obj, conv.ConvertFromInvariantString(child.Value));
                }
                else if (child.HasElements && depth < 3)
                {
                    var nested = p.GetValue(obj);
                    if (nested != null) Read(nested, child, depth + 1);
                }
            }
        }
    }
}
