using System;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>Converts a string to-from another type and back.</summary>
    public abstract class ConverterBase
    {
        /// <summary>
        /// Set by FieldBase for default converters. Here it is only used to fill in
        /// ConvertException.
        /// </summary>
        internal Type mDestinationType;

        public abstract object StringToField(string from);

        public virtual string FieldToString(object from)
        {
            // Null is written as an empty string, not as "null".
            if (from == null)
                return "";
            return from.ToString();
        }

        /// <summary>
        /// When true, empty strings are mapped to the field's null value instead of being passed to the converter.
        /// </summary>
        protected internal virtual bool CustomNullHandling
        {
            get { return false; }
        }

        /// <summary>
        /// Always throws, so code after a call is never reached.
        /// </summary>
        protected void ThrowConvertException(string from, string errorMsg)
        {
            throw new ConvertException(from, this.mDestinationType, errorMsg);
        }
    }
}
