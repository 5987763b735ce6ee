/*
 * GetDefaultConverter picks a ConverterBase subclass for a field type, BooleanConverter for bool
 * and TypeConverter for the rest, and records the declared type in mDestinationType; the nested
 * classes each turn one input string into a value in StringToField and report CustomNullHandling
 * as true.
 */
using System;
using System.Globalization;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>Default string-to-type converters for extracted fields.</summary>
    public static class ConvertHelpers
    {
        /// <summary>Converter for fieldType, mapping empty input to the field's null value; null for string.</summary>
        public static ConverterBase GetDefaultConverter(string fieldName, Type fieldType, CultureInfo culture = null)
        {
            // String fields need no conversion, so no converter is returned; a null type gets none
            // either.
            if (fieldType == null || fieldType == typeof(string)) return null;
            // For int? parsing targets int, while mDestinationType below keeps the declared int?.
            Type t = Nullable.GetUnderlyingType(fieldType) ?? fieldType;
            // The culture is fixed when the converter is created, defaulting to the current
            // culture at that moment.
            ConverterBase c = t == typeof(bool) ? new BooleanConverter() : (ConverterBase)new TypeConverter(t, culture ?? CultureInfo.CurrentCulture);
            c.mDestinationType = fieldType;
            return c;
        }

        /// <summary>Culture-aware parse of numbers, dates, times and other IConvertible types.</summary>
        public class TypeConverter : ConverterBase
        {
            private readonly Type _type;
            private readonly CultureInfo _culture;

            public TypeConverter(Type type, CultureInfo culture) { _type = type; _culture = culture; }

            protected internal override bool CustomNullHandling => true;

            public override object StringToField(string from)
            {
                // These types are parsed with their own Parse methods; Guid.Parse takes no
                // culture.
                if (_type == typeof(DateTime)) return DateTime.Parse(from, _culture);
                if (_type == typeof(TimeSpan)) return TimeSpan.Parse(from, _culture);
                if (_type == typeof(DateTimeOffset)) return DateTimeOffset.Parse(from, _culture);
                if (_type == typeof(Guid)) return Guid.Parse(from);
                // Case-insensitive, and accepts member names, numeric text such as "2" and
                // comma-separated flag names.
                if (_type.IsEnum) return Enum.Parse(_type, from, true);
                // Every other type goes through Convert.ChangeType with the culture; for example
                // "1,5" to double under de-DE gives 1.5.
                return Convert.ChangeType(from, _type, _culture);
            }
        }

        /// <summary>true/false, yes/no, y/n, on/off and 1/0, in any case.</summary>
        public class BooleanConverter : ConverterBase
        {
            protected internal override bool CustomNullHandling => true;

            public override object StringToField(string from)
            {
                // Trimmed and lower-cased first, so " YES " is true.
                switch (from.Trim().ToLowerInvariant())
                {
                    case "true": case "yes": case "y": case "on": case "1": return true;
                    case "false": case "no": case "n": case "off": case "0": return false;
                }
                // Any other text, such as "2" or an empty string after trimming, goes to
                // ThrowConvertException with this message.
                ThrowConvertException(from, "The value is not a boolean.");
                return null;
            }
        }

        /// <summary>Keeps only the date part of the parsed value.</summary>
        public class DateTimeConverterDateOnly : ConverterBase
        {
            protected internal override bool CustomNullHandling => true;

            /// <summary>
            /// The time part is discarded: input holding 14:30 gives midnight of the same day.
            /// </summary>
            public override object StringToField(string from) => DateTime.Parse(from, CultureInfo.CurrentCulture).Date;
        }

        /// <summary>Parses a time of day; the result is that time on DateTime.MinValue's date.</summary>
        public class DateTimeConverterTimeOnly : ConverterBase
        {
            protected internal override bool CustomNullHandling => true;

            /// <summary>
            /// Any date in the input is discarded and only the time of day is kept.
            /// </summary>
            public override object StringToField(string from) => DateTime.MinValue + DateTime.Parse(from, CultureInfo.CurrentCulture).TimeOfDay;
        }
    }
}
