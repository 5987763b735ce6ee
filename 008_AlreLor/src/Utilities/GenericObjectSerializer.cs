/*
 * Turns an object's public instance properties into key/value text, either as one delimited string
 * or as a dictionary. Class-typed properties are walked recursively, and their keys take dotted
 * prefixes such as "Address.City". Both serializers share static per-type caches of property lists
 * and default values. A thread-static list holds the objects on the current nesting path, which
 * stops reference cycles. Dates use a format chosen from their content, and array elements become
 * indexed keys. With bIgnoreDefaults set, blank strings, default DateTimes and zero or non-finite
 * doubles are left out. The Dump methods are presets of ToSerializedString.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Text;

namespace AlreLor.Utilities
{
    public static class GenericObjectSerializer
    {
        /// <summary>
        /// Holds the public instance properties of each Type, filled on first use by either
        /// serializer. Lazy defers creating the dictionary until the first access.
        /// </summary>
        private static Lazy<Dictionary<Type, PropertyInfo[]>> m_Cache = new Lazy<Dictionary<Type, PropertyInfo[]>>();
        /// <summary>
        /// Holds a boxed default instance for each value-type property type. Values are compared
        /// against it with Equals to detect properties that were never set.
        /// </summary>
        private static Lazy<Dictionary<Type, object>> m_DefaultValues = new Lazy<Dictionary<Type, object>>();

        /// <summary>
        /// Objects whose nested properties are being written on this thread, outermost first.
        /// </summary>
        [ThreadStatic]
        private static List<object> m_Visiting;

        /// <summary>
        /// A [ThreadStatic] field starts out null on each thread, so every thread creates its own
        /// list on first access.
        /// </summary>
        private static List<object> Visiting
        {
            get { return m_Visiting ?? (m_Visiting = new List<object>()); }
        }

        /// <summary>
        /// Compares by reference rather than Equals, so a distinct object that is merely
        /// value-equal to an ancestor is still serialized. The search is a linear scan over the
        /// nesting depth.
        /// </summary>
        private static bool IsVisiting(object val)
        {
            foreach (var item in Visiting)
                if (ReferenceEquals(item, val))
                    return true;
            return false;
        }

        /// <summary>
        /// Returns DateTime formatted as minimalistic yet parsable and readable string
        /// </summary>
        /// <param name="dt">DateTime to convert</param>
        /// <returns>string formatted from DateTime</returns>
        public static string GetBestParsableAndReadableDateTimeFormatStrnig(DateTime dt)
        {
            // January 1 of years 1, 1900 or 1970 is treated as carrying no date, so only the time
            // is written. For example, 13:05 with 250 ms gives "13:05:00.250". Midnight on that
            // day gives "00:00:00" because this branch is checked first.
            string dateFormat = "O";

            // accept time only is date is turned down
            if (dt.Day == 1 && dt.Month == 1 &&
                (dt.Year == 1900 || dt.Year == 1970 || dt.Year == 1))
            {
                if (dt.Millisecond == 0)
                {
                    dateFormat = "HH:mm:ss";
                }
                else
                {
                    dateFormat = "HH:mm:ss.fff";
                }
            }
            else
            {
                // check if Time is turned off
                if (dt.TimeOfDay.Ticks == 0L)
                {
                    dateFormat = "yyyy-MM-dd";
                }
                else
                {
                    // When milliseconds are present, ".fff" keeps only three fractional digits and
                    // drops any sub-millisecond ticks. When the time has no milliseconds, "O" is
                    // used, which keeps all seven digits and the Kind offset.
                    if (dt.Millisecond != 0)
                    {
                        dateFormat = "yyyy-MM-ddTHH:mm:ss.fff";
                    }
                    else
                    {
                        // default, parsable and readbable format
                        dateFormat = "O";
                    }
                }
            }
            return dateFormat;
        }

        public static bool IsNumericType(Type t)
        {
            // Unwraps Nullable<T>, so int? is tested as int.
            Type type = ((t.IsGenericType && (t.GetGenericTypeDefinition() == typeof(Nullable<>)))
                      ? Nullable.GetUnderlyingType(t)
                      : t);

            // Type.GetTypeCode reports an enum as its underlying integer type, so enums count as
            // numeric. Char and BigInteger do not.
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.UInt16:
                case TypeCode.UInt32:
                case TypeCode.UInt64:
                case TypeCode.Int16:
                case TypeCode.Int32:
                case TypeCode.Int64:
                case TypeCode.Decimal:
                case TypeCode.Double:
                case TypeCode.Single:
                    return true;

                default:
                    return false;
            }
        }

        public static bool IsIntegerType(Type t)
        {
            Type type = ((t.IsGenericType && (t.GetGenericTypeDefinition() == typeof(Nullable<>)))
                      ? Nullable.GetUnderlyingType(t)
                      : t);

            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.UInt16:
                case TypeCode.UInt32:
                case TypeCode.UInt64:
                case TypeCode.Int16:
                case TypeCode.Int32:
                case TypeCode.Int64:
                    return true;

                default:
                    return false;
            }
        }

        public static bool IsDateTime(Type t)
        {
            Type type = ((t.IsGenericType && (t.GetGenericTypeDefinition() == typeof(Nullable<>)))
                      ? Nullable.GetUnderlyingType(t)
                      : t);

            // DateTime? counts as a DateTime. DateTimeOffset reports TypeCode.Object, so it does
            // not.
            if (Type.GetTypeCode(type) == TypeCode.DateTime)
                return true;
            else
                return false;
        }

        public static bool IsBooleanType(Type t)
        {
            Type type = ((t.IsGenericType && (t.GetGenericTypeDefinition() == typeof(Nullable<>)))
                      ? Nullable.GetUnderlyingType(t)
                      : t);

            if (Type.GetTypeCode(type) == TypeCode.Boolean)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Returns DateTime formatted as either minimalistic,
        /// parsable and readable string
        /// or , if Millisecond != 0, a best combination string
        /// of both if possible.
        /// </summary>
        /// <param name="dt">DateTime to convert</param>
        /// <returns>string formatted from DateTime</returns>
        public static string DateTimeToReadableString(DateTime dt)
        {
            // The invariant culture keeps the separators and digits fixed whatever the current
            // thread's culture is.
            return dt.ToString(GetBestParsableAndReadableDateTimeFormatStrnig(dt), CultureInfo.InvariantCulture);
        }

        public static string DumpObjectToParsableString(object obj, string prefix = "")
        {
            // Only string values pass through the escape function. There every ';' becomes '_', so
            // a value cannot be mistaken for the "; " separator.
            return ToSerializedString(obj, "; ", "=", "", s => s.Replace(";", "_"), prefix, true).ToString();
        }

        public static string DumpObjectToReadableStringWithNewLines(object obj, string prefix = "")
        {
            // Same rules as the parsable dump, but each pair ends its own line.
            return ToSerializedString(obj, ";\r\n", "=", "", s => s.Replace(";", "_"), prefix, true).ToString();
        }

        public static string DumpObjectAsUriString(object obj, string prefix = "")
        {
            // String values are URL-encoded and the encoder's '+' is turned back into a space.
            // Keys and non-string values are not encoded.
            return ToSerializedString(obj, "&", "=", "", s => System.Web.HttpUtility.UrlEncode(s).Replace("+", " "), prefix, true).ToString();
        }

        /// <summary>
        /// obj must not be null, because GetType is called on it. keyMark goes before each key, and
        /// recursivePrefix is the dotted path of the enclosing properties.
        /// </summary>
        public static StringBuilder ToSerializedString(object obj, string separator, string valueAssigner,
            string keyMark, Func<string, string> valueEscapeFunc, string recursivePrefix, bool bIgnoreDefaults)
        {
            var sb = new StringBuilder();

            PropertyInfo[] properties;
            var type = obj.GetType();
            // Reflection runs once per type, and later calls for that type reuse the cached array.
            if (!m_Cache.Value.TryGetValue(type, out properties))
            {
                properties = type.GetProperties(BindingFlags.Public | BindingFlags.Instance);
                m_Cache.Value.Add(type, properties);
            }

            // Stays empty until something has been written, so the separator goes only between
            // entries and never at the start.
            var prefix = "";
            foreach (var prop in properties)
            {
                // Skips indexers, which are conventionally named Item and cannot be read without
                // an index. An ordinary property named Item is skipped as well.
                if (prop.Name == "Item")
                {
                    continue;
                }

                object val = null;
                try
                {
                    // A getter that throws causes that property to be skipped instead of aborting
                    // the whole dump.
                    val = prop.GetValue(obj);
                }
                catch
                {
                    continue;
                }

                // A null value writes nothing, even when bIgnoreDefaults is false.
                if (val == null)
                {
                    continue;
                }

                object defValue = null;
                // The default is 0 for numbers, false for bool and MinValue for DateTime. For int?
                // the default is null, so a nullable holding 0 is still written.
                if (prop.PropertyType.IsValueType || prop.PropertyType == typeof(DateTime))
                {
                    if (!m_DefaultValues.Value.TryGetValue(prop.PropertyType, out defValue))
                    {
                        defValue = Activator.CreateInstance(prop.PropertyType);
                        m_DefaultValues.Value.Add(prop.PropertyType, defValue);
                    }
                }

                // DateTime arrays are indexed from 0 and their elements are not escaped. For
                // example, a property Times with two elements gives "Times[0]=…; Times[1]=…".
                if (prop.PropertyType.IsArray && (val.GetType() == typeof(DateTime[])))
                {
                    var count = 0;

                    foreach (var item in ((DateTime[]) val))
                    {
                        sb.Append(string.Format("{0}{1}{2}{3}[{4}]{5}{6}", prefix, keyMark, recursivePrefix, prop.Name,
                            count, valueAssigner, DateTimeToReadableString(item)));
                        count++;
                        prefix = separator;
                    }
                }
                else if (prop.PropertyType.IsArray)
                {
                    // Other arrays are indexed from 1, so Tags {"a","b"} gives "Tags[1]=a;
                    // Tags[2]=b". Elements are written even when they are defaults, and a null
                    // element becomes an empty value.
                    var count = 1;

                    foreach (var item in (Array) val)
                    {
                        // Elements are formatted with the current culture, and string elements are
                        // escaped like string properties.
                        sb.Append(string.Format("{0}{1}{2}{3}[{4}]{5}{6}", prefix, keyMark, recursivePrefix, prop.Name,
                            count, valueAssigner, item is string s ? valueEscapeFunc(s) : item));
                        count++;
                        prefix = separator;
                    }
                }
                else if (prop.PropertyType == typeof(string))
                {
                    // With bIgnoreDefaults set, an empty or whitespace-only string is omitted.
                    if(!bIgnoreDefaults || !string.IsNullOrWhiteSpace(val.ToString()))
                        sb.Append(prefix + keyMark + recursivePrefix + prop.Name + valueAssigner + valueEscapeFunc(val != null ? val.ToString() : null));
                }
                else if (prop.PropertyType == typeof(DateTime))
                {
                    // With bIgnoreDefaults set, DateTime.MinValue is omitted.
                    if(!bIgnoreDefaults || !(val.Equals(defValue)))
                        sb.Append(prefix + keyMark + recursivePrefix + prop.Name + valueAssigner + DateTimeToReadableString((DateTime)val));
                }
                else if (prop.PropertyType == typeof(double))
                {
                    // && binds tighter than ||, so without bIgnoreDefaults every double is
                    // written, including NaN. With it, 0, NaN and ±Infinity are dropped, because
                    // Double.Equals treats NaN as equal to NaN. The value is formatted with the
                    // current culture, so 1.5 may appear as "1,5".
                    if(!bIgnoreDefaults || !(val.Equals(defValue)) && !val.Equals(double.NaN) && !val.Equals(double.NegativeInfinity) && !val.Equals(double.PositiveInfinity))
                        sb.Append(prefix + keyMark + recursivePrefix + prop.Name + valueAssigner + string.Format("{0}", val));
                }
                else if (prop.PropertyType.IsValueType && !val.Equals(defValue))
                {
                    sb.Append(string.Format("{0}{1}{2}{3}{4}{5}", prefix, keyMark, recursivePrefix, prop.Name,
                        valueAssigner, val));
                }
                else if (prop.PropertyType.IsClass)
                {
                    // An object already on the current nesting path is not written again.
                    if (ReferenceEquals(val, obj) || IsVisiting(val))
                        continue;

                    // Pushes the parent rather than val, which lets deeper levels detect val's
                    // ancestors. The finally block pops it even if the recursion throws.
                    Visiting.Add(obj);
                    try
                    {
                        // The first call only tests whether the nested object yields any text. The
                        // identical second call builds the text that is appended.
                        var tmp = ToSerializedString(val, separator, valueAssigner, keyMark, valueEscapeFunc,
                            recursivePrefix + prop.Name + ".", bIgnoreDefaults);
                        if (tmp.Length > 0)
                        {
                            // One separator precedes the nested block, and the block separates its
                            // own entries internally.
                            sb.Append(prefix);
                            sb.Append(ToSerializedString(val, separator, valueAssigner, keyMark, valueEscapeFunc,
                                recursivePrefix + prop.Name + ".", bIgnoreDefaults));
                        }
                    }
                    finally
                    {
                        Visiting.RemoveAt(Visiting.Count - 1);
                    }
                }

                // Once anything has been written, later entries are preceded by the separator.
                if (sb.Length > 0)
                    prefix = separator;
            }

            return sb;
        }

        /// <summary>
        /// Applies the same skipping rules as ToSerializedString, but returns a dictionary. Keys
        /// are the dotted path plus the property name, and every value is non-null because null is
        /// replaced by "".
        /// </summary>
        public static Dictionary<string,string> ToSerializedDictionary(object obj,
            Func<string, string> valueEscapeFunc, string recursivePrefix, bool bIgnoreDefaults)
        {
            var res = new Dictionary<string,string>();

            PropertyInfo[] properties;
            var type = obj.GetType();
            if (!m_Cache.Value.TryGetValue(type, out properties))
            {
                properties = type.GetProperties(BindingFlags.Public | BindingFlags.Instance);
                m_Cache.Value.Add(type, properties);
            }

            foreach (var prop in properties)
            {
                if (prop.Name == "Item")
                {
                    continue;
                }

                object val = null;
                try
                {
                    val = prop.GetValue(obj);
                }
                catch
                {
                    continue;
                }

                if (val == null)
                {
                    continue;
                }

                object defValue = null;
                if (prop.PropertyType.IsValueType || prop.PropertyType == typeof(DateTime))
                {
                    if (!m_DefaultValues.Value.TryGetValue(prop.PropertyType, out defValue))
                    {
                        defValue = Activator.CreateInstance(prop.PropertyType);
                        m_DefaultValues.Value.Add(prop.PropertyType, defValue);
                    }
                }

                if (prop.PropertyType.IsArray && (val.GetType() == typeof(DateTime[])))
                {
                    var count = 0;

                    foreach (var item in ((DateTime[]) val))
                    {
                        // Add throws if the same key is produced twice.
                        res.Add(string.Format("{0}{1}[{2}]", recursivePrefix, prop.Name,count), DateTimeToReadableString(item) ?? "");
                        count++;
                    }
                }
                else if (prop.PropertyType.IsArray)
                {
                    var count = 1;
                    foreach (var item in (Array) val)
                    {
                        // Non-string elements are formatted with the current culture through
                        // interpolation.
                        res.Add(string.Format("{0}{1}[{2}]", recursivePrefix, prop.Name,count), item is string s ? valueEscapeFunc(s) ?? "" : $"{item}");
                        count++;
                    }
                }
                else if (prop.PropertyType == typeof(string))
                {
                    if (!bIgnoreDefaults || !string.IsNullOrWhiteSpace(val.ToString()))
                        res.Add(recursivePrefix + prop.Name, valueEscapeFunc(val != null ? val.ToString() : null) ?? "");
                }
                else if (prop.PropertyType == typeof(DateTime))
                {
                    if (!bIgnoreDefaults || !(val.Equals(defValue)))
                        res.Add(recursivePrefix + prop.Name, DateTimeToReadableString((DateTime)val) ?? "");
                }
                else if (prop.PropertyType == typeof(double))
                {
                    if (!bIgnoreDefaults || !(val.Equals(defValue)) && !val.Equals(double.NaN) && !val.Equals(double.NegativeInfinity) && !val.Equals(double.PositiveInfinity))
                        res.Add(recursivePrefix + prop.Name, $"{val}");
                }
                else if (prop.PropertyType.IsValueType && !val.Equals(defValue))
                {
                    res.Add(recursivePrefix + prop.Name, $"{val}");
                }
                else if (prop.PropertyType.IsClass)
                {
                    // An object already on the current nesting path is not written again.
                    if (ReferenceEquals(val, obj) || IsVisiting(val))
                        continue;

                    Visiting.Add(obj);
                    try
                    {
                        var tmp = ToSerializedDictionary(val, valueEscapeFunc,
                            recursivePrefix + prop.Name + ".", bIgnoreDefaults);
                        if (tmp.Count > 0)
                        {
                            // Nested entries are copied with the indexer, so a clashing key
                            // overwrites the earlier value instead of throwing.
                            foreach(var item in tmp)
                                res[item.Key] = item.Value;
                        }
                    }
                    finally
                    {
                        Visiting.RemoveAt(Visiting.Count - 1);
                    }
                }
            }

            return res;
        }
    }
}
