/*
 * Adapts delimited-field parsing to W3C log files: a raw value of "-" is passed on as null before
 * the base class converts it. After base.Init returns, Init changes the entries in Fields whose
 * names are recognized W3C columns, giving them nullable types and matching default converters.
 */
using System;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>
    /// Parses W3C delimited files, which can have dates in the header of the files and have some
    /// different delimiters or null values, etc.
    /// </summary>
    public class LogW3CValueExtractor : DelimitedFieldsValueExtractor
    {
        public LogW3CValueExtractor(
            DelimitedFieldsValueExtractor.Options options,
            string header = null,
            string convertCulture = null)
            : base(options, header, convertCulture)
        {
        }

        /// <summary>
        /// A W3C "-" becomes null, which GetValueFromString then treats like an empty value.
        /// </summary>
        protected override void SetFieldValue(int index, string value)
        {
            // The W3C standard allows '-' as well as empty strings.

            if (value == "-")
                value = null;
            base.SetFieldValue(index, value);
        }

        public override void Init()
        {
            base.Init();

            // Determines the default field types for a W3C file.
            foreach (var fb in Fields)
            {
                Type t = typeof(string);
                // Lower-casing makes the match case-insensitive, so "SC-Status" still maps to
                // int?.
                switch (fb.FieldName.ToLower())
                {
                    case "date":
                        t = typeof(DateTime?);
                        break;
                    case "time":
                        t = typeof(TimeSpan?);
                        break;
                    case "s-port":
                        t = typeof(int?);
                        break;
                    case "sc-status":
                        t = typeof(int?);
                        break;
                    case "sc-substatus":
                        t = typeof(int?);
                        break;
                    case "httpstatus":
                        t = typeof(int?);
                        break;
                    case "bytessent":
                        t = typeof(long?);
                        break;
                    case "bytesreceived":
                        t = typeof(long?);
                        break;
                    case "timetaken":
                        t = typeof(long?);
                        break;
                }
                // Columns not named in the switch keep whatever type and converter base.Init gave
                // them.
                if (t != typeof(string))
                {
                    fb.FieldType = t;
                    // The converter gets ConversionCultureInfo, which comes from the constructor's
                    // culture name or falls back to the current culture.
                    fb.Converter = ConvertHelpers.GetDefaultConverter(fb.FieldName, t, ConversionCultureInfo);
                }
            }
        }
    }
}
