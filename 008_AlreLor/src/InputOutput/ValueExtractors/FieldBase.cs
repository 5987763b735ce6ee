using System;
using log4net;

using System.Reflection;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>
    /// Info about a field value in a DataRow, and how to extract it, and from that create the object property
    /// </summary>
    public class FieldBase
    {
        #region Constructor

        /// <summary>
        /// By default a field trims whitespace from both ends, has no converter and no length limit
        /// (MaxLength 0).
        /// </summary>
        public FieldBase()
        {
            this.FieldName = "Field";
            this.FieldType = typeof(string);
            this.TrimMode = TrimModeEnum.Both;
            this.Converter = null;
            this.TrimChars = null;
            this.NullValue = null;
            this.CantBeEmpty = false;
            this.IgnoreConvertExceptions = false;
            this.MaxLength = 0;
        }

        /// <summary>
        /// The destination type is copied onto the converter so that ThrowConvertException can
        /// report which type failed.
        /// </summary>
        public FieldBase(PropertyInfo fi): this()
        {
            this.FieldType = fi.PropertyType;
            this.FieldName = fi.Name;
            this.Converter = ConvertHelpers.GetDefaultConverter(this.FieldName ?? fi.Name, this.FieldType);
            if (this.Converter != null) this.Converter.mDestinationType = this.FieldType;
        }
        #endregion

        #region Public Variables

        /// <summary>
        /// The type for this property in the output / destination object.
        /// </summary>
        /// <value>The type.</value>
        public Type FieldType { get; set; }

        private ConverterTypeEnum _ConverterType = ConverterTypeEnum.String;

        public ConverterTypeEnum ConverterType
        {
            get { return _ConverterType; }
            // Only String forces FieldType. Other converter types leave FieldType unchanged.
            set {
                _ConverterType = value;
                switch (_ConverterType)
                {
                    case ConverterTypeEnum.String:
                        this.FieldType = typeof(string);
                        break;
                }
            }
        }

        public ConverterBase Converter { get; set; }

        /// <summary>
        /// Ignored when reading and writing
        /// </summary>
        public bool Ignored { get; set; } = false;

        /// <summary>
        /// NullValue is read as a C# literal once and cached in _nullValue. An empty result means
        /// the null value is plain null.
        /// </summary>
        private object GetNullValue()
        {
            if (_nullValue == null) _nullValue = Utilities.StringFromCSharp.StringFromCSharpLiteral(this.NullValue);
            if (string.IsNullOrEmpty(_nullValue)) return null;
            else if (Converter == null)
            {
                Type t = this.FieldType;
                // A string null value is also cut to MaxLength.
                if (t == typeof(string)) return TruncateString(_nullValue);
                else return Convert.ChangeType(_nullValue, t);
            }
            else
            {
                return Converter.StringToField(_nullValue);
            }
        }

        public TrimModeEnum TrimMode { get; set; }

        /// <summary>
        /// Specifies the chars removed when trim the field. [nullable]
        /// </summary>
        public char[] TrimChars { get; set; }

        /// <summary>
        /// If a value is not present, raises a ConvertException.
        /// </summary>
        public bool CantBeEmpty { get; set; }

        /// <summary>
        /// If true, a value that cannot be converted yields the null value instead of raising an exception.
        /// </summary>
        public bool IgnoreConvertExceptions { get; set; }

        /// <summary>Indicates the maximum field length.</summary>
        /// <returns>The field length.</returns>
        public int MaxLength { get; set; }

        /// <summary>The caption shown for the field; the field name is used when it is empty.</summary>
        public string FieldCaption { get; set; }

        /// <summary>
        /// This is the name of the field in the input value extractor, and also the name of the object property, unless overridden.
        /// </summary>
        public string FieldName { get; set; } = null;

        /// <summary>
        /// For example: the static string that is the value of an empty field
        /// When the value in the input is empty this string is converted and used instead
        /// </summary>
        public string NullValue { get; set; } = "";

        /// <summary>
        /// Cache for the parsed NullValue; filled on first use by GetNullValue.
        /// </summary>
        private string _nullValue = null;

        #endregion

        /// <summary>Creates a copy of this field definition.</summary>
        public FieldBase Clone()
        {
            // Converter and TrimChars are shared with the copy by reference. The _nullValue cache
            // is not copied, so the clone parses NullValue again.
            FieldBase obj = new FieldBase();
            obj.FieldType = this.FieldType;
            obj.Converter = this.Converter;
            obj.NullValue = this.NullValue;
            obj.TrimMode = this.TrimMode;
            obj.TrimChars = this.TrimChars;
            obj.Ignored = this.Ignored;
            obj.FieldName = this.FieldName;
            obj.CantBeEmpty = this.CantBeEmpty;
            obj.FieldCaption = this.FieldCaption;
            obj.IgnoreConvertExceptions = this.IgnoreConvertExceptions;
            obj.MaxLength = this.MaxLength;
            return obj;
        }

        #region StringToField

        /// <summary>Converts an extracted string to the value of this field.</summary>
        public object GetValueFromString(string extractedString)
        {
            try
            {
                // Trimming runs before the empty checks, so under the default mode a
                // whitespace-only value counts as empty.
                if (extractedString != null) extractedString = TrimString(extractedString);

                if (this.Converter == null)
                {
                    // CantBeEmpty is only enforced when there is no converter.
                    if (CantBeEmpty && string.IsNullOrEmpty(extractedString))
                        throw new InvalidOperationException("The value is empty and must be populated.");

                    if (string.IsNullOrEmpty(extractedString)) return GetNullValue();
                    Type t = this.FieldType;
                    if (t == typeof(string)) return TruncateString(extractedString);
                    return Convert.ChangeType(extractedString, t);
                }
                else
                {
                    // With a converter, empty strings are passed to it unless it opts into
                    // CustomNullHandling.
                    if (Converter.CustomNullHandling && string.IsNullOrEmpty(extractedString))
                        return GetNullValue();
                    return Converter.StringToField(extractedString);
                }
            }
            catch (Exception ex)
            {
                // Any failure, including an empty value that CantBeEmpty rejects, yields the null
                // value instead of an exception.
                if (this.IgnoreConvertExceptions)
                {
                    return GetNullValue();
                }

                // Converters from this assembly pass their message through unchanged. Other
                // converters get a message naming the converter and the exception type.
                if (Converter == null || Converter.GetType().Assembly == typeof(FieldBase).Assembly)
                {
                    throw new ConvertException(
                        extractedString,
                        this.FieldType,
                        this.FieldName,
                        ex.Message,
                        ex);
                }
                else
                {
                    throw new ConvertException(
                        extractedString,
                        this.FieldType,
                        this.FieldName,
                        "The custom field converter: " + Converter.GetType().Name + " throws an " + ex.GetType().Name + " with the message: " + ex.Message,
                        ex);
                }
            }
        }
        private string TrimString(string extractedString)
        {
            switch (TrimMode)
            {
                case TrimModeEnum.None:
                    return extractedString;
                case TrimModeEnum.Both:
                    // A null TrimChars trims whitespace.
                    return extractedString.Trim(TrimChars);
                case TrimModeEnum.Left:
                    return extractedString.TrimStart(TrimChars);
                case TrimModeEnum.Right:
                    return extractedString.TrimEnd(TrimChars);
                default:
                    // Reached only by an integer cast to a value the enum does not define.
                    throw new Exception("Invalid trim mode in FieldBase.TrimString -> " + TrimMode.ToString());
            }
        }
        private string TruncateString(string extractedString)
        {
            // MaxLength of 0 or less means no limit. With MaxLength 3, "abcdef" becomes "abc".
            if (MaxLength > 0 && extractedString.Length > MaxLength)
                return extractedString.Substring(0, MaxLength);
            else
                return extractedString;
        }
        #endregion

        public override string ToString()
        {
            return FieldName + " (" + FieldType.Name + ")";
        }

        public enum ConverterTypeEnum
        {
            String = 1,
            Integer = 2,
            Number = 3,
            DateTime = 4
        }

        public enum TrimModeEnum
        {
            None,
            Both,
            Left,
            Right
        }
    }
}
