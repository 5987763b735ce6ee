// Stands in for YAXLib (the XML serializer of public properties): the serializer, its policy enums,
// attributes and ICustomSerializer that the callers use, with a real XML round trip.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace YAXLib
{
    public enum YAXExceptionHandlingPolicies { ThrowWarningsAndErrors, ThrowErrorsOnly, DoNotThrow }
    public enum YAXExceptionTypes { Ignore, Warning, Error }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class YAXDontSerializeAttribute : Attribute { }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class YAXSerializableFieldAttribute : Attribute { }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Class)]
    public class YAXCustomSerializerAttribute : Attribute
    {
        public YAXCustomSerializerAttribute(Type customSerializerType) { CustomSerializerType = customSerializerType; }
        public Type CustomSerializerType { get; }
    }

    public interface ICustomSerializer<T>
    {
        void SerializeToAttribute(T objectToSerialize, XAttribute attrToFill);
        void SerializeToElement(T objectToSerialize, XElement elemToFill);
        string SerializeToValue(T objectToSerialize);
        T DeserializeFromAttribute(XAttribute attrib);
        T DeserializeFromElement(XElement element);
        T DeserializeFromValue(string value);
    }

    public class YAXException : Exception
    {
        public YAXException(string message, Exception inner = null) : base(message, inner) { }
    }

    /// <summary>
    /// Writes public read/write properties (and members marked YAXSerializableField) as elements;
    /// simple values as invariant text, collections and dictionaries as item elements, and values
    /// whose type differs from the declared one with a realtype attribute.
    /// </summary>
    public class YAXSerializer
    {
        /// <summary>
        /// This stub writes a plain realtype attribute with no namespace, while YAXLib writes
        /// realtype in its own yaxlib XML namespace.
        /// </summary>
        private const string RealType = "realtype";
        private readonly Type m_Type;
        private readonly YAXExceptionHandlingPolicies m_Policy;
        private object m_BaseObject;

        public YAXSerializer(Type type) : this(type, YAXExceptionHandlingPolicies.ThrowErrorsOnly) { }
        public YAXSerializer(Type type, YAXExceptionHandlingPolicies policy) : this(type, policy, YAXExceptionTypes.Error) { }
        /// <summary>
        /// This stub ignores defaultExceptionType, so every member error counts as an error. In
        /// YAXLib, this argument decides whether a problem counts as a warning or an error under
        /// the chosen policy.
        /// </summary>
        public YAXSerializer(Type type, YAXExceptionHandlingPolicies policy, YAXExceptionTypes defaultExceptionType)
        {
            m_Type = type;
            m_Policy = policy;
        }

        public void SetDeserializationBaseObject(object obj) { m_BaseObject = obj; }

        public string Serialize(object obj)
        {
            return WriteValue(new XElement(XmlName(m_Type)), obj, m_Type).ToString();
        }

        public object Deserialize(string input)
        {
            try
            {
                var root = XElement.Parse(input);
                var result = ReadValue(root, m_Type, m_BaseObject);
                m_BaseObject = null;
                return result;
            }
            catch (Exception ex) when (m_Policy == YAXExceptionHandlingPolicies.DoNotThrow && !(ex is OutOfMemoryException))
            {
                return null;
            }
        }

        private static string XmlName(Type t)
        {
            var name = t.Name;
            var tick = name.IndexOf('`');
            return XmlConvert(tick > 0 ? name.Substring(0, tick) : name);
        }

        private static string XmlConvert(string name) { return System.Xml.XmlConvert.EncodeLocalName(name); }

        private static bool IsSimple(Type t)
        {
            t = Nullable.GetUnderlyingType(t) ?? t;
            return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime)
                || t == typeof(Guid) || t == typeof(TimeSpan) || t == typeof(DateTimeOffset) || t == typeof(Type);
        }

        private static IEnumerable<MemberInfo> Members(Type t)
        {
            const BindingFlags all = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
            foreach (var m in t.GetMembers(all))
            {
                if (m.IsDefined(typeof(YAXDontSerializeAttribute), true)) continue;
                bool marked = m.IsDefined(typeof(YAXSerializableFieldAttribute), true);
                if (m is PropertyInfo p && p.GetIndexParameters().Length == 0 && p.CanRead
                    && (marked || (p.GetMethod.IsPublic && p.CanWrite && p.SetMethod.IsPublic)))
                    yield return m;
                else if (m is FieldInfo f && marked)
                    yield return m;
            }
        }

        private static Type MemberType(MemberInfo m) { return m is PropertyInfo p ? p.PropertyType : ((FieldInfo)m).FieldType; }
        private static object GetMember(MemberInfo m, object o) { return m is PropertyInfo p ? p.GetValue(o, null) : ((FieldInfo)m).GetValue(o); }
        private static bool CanSet(MemberInfo m) { return m is FieldInfo || ((PropertyInfo)m).CanWrite; }
        private static void SetMember(MemberInfo m, object o, object v)
        {
            if (m is PropertyInfo p) p.SetValue(o, v, null); else ((FieldInfo)m).SetValue(o, v);
        }

        private XElement WriteValue(XElement elem, object value, Type declared, int depth = 0)
        {
            if (value == null) return elem;
            var actual = value.GetType();
            if (actual != declared && !(Nullable.GetUnderlyingType(declared) == actual))
                elem.SetAttributeValue(RealType, actual.FullName);
            if (depth > 32) return elem;
            if (IsSimple(actual))
                elem.Value = ToText(value);
            else if (value is IDictionary dict)
            {
                foreach (DictionaryEntry e in dict)
                    elem.Add(new XElement("KeyValuePair",
                        WriteValue(new XElement("Key"), e.Key, typeof(object), depth + 1),
                        WriteValue(new XElement("Value"), e.Value, typeof(object), depth + 1)));
            }
            else if (value is IEnumerable list)
            {
                var itemType = ItemType(actual);
                foreach (var item in list)
                    elem.Add(WriteValue(new XElement(XmlName(item?.GetType() ?? itemType)), item, itemType, depth + 1));
            }
            else
            {
                foreach (var m in Members(actual))
                {
                    try
                    {
                        var child = new XElement(XmlConvert(m.Name));
                        var v = GetMember(m, value);
                        var custom = m.GetCustomAttribute<YAXCustomSerializerAttribute>(true);
                        if (custom != null)
                            CustomCall(custom.CustomSerializerType, "SerializeToElement", v, child);
                        else
                            WriteValue(child, v, MemberType(m), depth + 1);
                        elem.Add(child);
                    }
                    catch (Exception ex) { OnError(m.Name, ex); }
                }
            }
            return elem;
        }

        private object ReadValue(XElement elem, Type declared, object existing = null)
        {
            var typeName = (string)elem.Attribute(RealType);
            var t = typeName != null ? FindType(typeName) ?? declared : declared;
            if (IsSimple(t))
                return elem.IsEmpty && t != typeof(string) ? null : FromText(elem.Value, t);
            if (t.IsArray)
            {
                var items = elem.Elements().Select(e => ReadValue(e, t.GetElementType())).ToArray();
                var arr = Array.CreateInstance(t.GetElementType(), items.Length);
                for (int i = 0; i < items.Length; i++) arr.SetValue(items[i], i);
                return arr;
            }
            var obj = existing ?? Activator.CreateInstance(t, true);
            if (obj is IDictionary dict)
            {
                dict.Clear();
                foreach (var kv in elem.Elements("KeyValuePair"))
                    dict[ReadValue(kv.Element("Key"), typeof(object))] = ReadValue(kv.Element("Value"), typeof(object));
            }
            else if (obj is IList list)
            {
                list.Clear();
                foreach (var e in elem.Elements()) list.Add(ReadValue(e, ItemType(t)));
            }
            else
            {
                foreach (var m in Members(t))
                {
                    var child = elem.Element(XmlConvert(m.Name));
                    if (child == null || (child.IsEmpty && !child.HasAttributes && !IsSimple(MemberType(m)))) continue;
                    try
                    {
                        var custom = m.GetCustomAttribute<YAXCustomSerializerAttribute>(true);
                        var current = GetMember(m, obj);
                        object v = custom != null
                            ? CustomCall(custom.CustomSerializerType, "DeserializeFromElement", child)
                            : ReadValue(child, MemberType(m), IsSimple(MemberType(m)) || !CanSet(m) ? current : null);
                        if (CanSet(m)) SetMember(m, obj, v);
                    }
                    catch (Exception ex) { OnError(m.Name, ex); }
                }
            }
            return obj;
        }

        private static object CustomCall(Type serializerType, string method, params object[] args)
        {
            var serializer = Activator.CreateInstance(serializerType, true);
            var iface = serializerType.GetInterfaces().First(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(ICustomSerializer<>));
            try { return iface.GetMethod(method).Invoke(serializer, args); }
            catch (TargetInvocationException ex) { throw ex.InnerException; }
        }

        /// <summary>
        /// With DoNotThrow, this stub drops the error, while YAXLib records it in the serializer's
        /// ParsingErrors list.
        /// </summary>
        private void OnError(string member, Exception ex)
        {
            if (m_Policy != YAXExceptionHandlingPolicies.DoNotThrow)
                throw new YAXException("Error serializing member " + member + ": " + ex.Message, ex);
        }

        private static Type ItemType(Type t)
        {
            if (t.IsArray) return t.GetElementType();
            var e = t.GetInterfaces().Concat(new[] { t }).FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            return e?.GetGenericArguments()[0] ?? typeof(object);
        }

        private static Type FindType(string name)
        {
            return Type.GetType(name) ?? AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(name)).FirstOrDefault(x => x != null);
        }

        private static string ToText(object v)
        {
            switch (v)
            {
                case DateTime d: return d.ToString("o", CultureInfo.InvariantCulture);
                case Type tp: return tp.AssemblyQualifiedName;
                case IFormattable f: return f.ToString(null, CultureInfo.InvariantCulture);
                default: return v.ToString();
            }
        }

        private static object FromText(string s, Type t)
        {
            t = Nullable.GetUnderlyingType(t) ?? t;
            if (t == typeof(string)) return s;
            if (t == typeof(Type)) return Type.GetType(s);
            if (t == typeof(DateTime)) return DateTime.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            return TypeDescriptor.GetConverter(t).ConvertFromInvariantString(s);
        }
    }
}
