/*
 * Describes a failed string-to-type conversion, keeping the input text, the target type and an
 * optional field name as properties and building the message from them.
 */
using System;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>Raised when an extracted string cannot be converted to its field's type.</summary>
    public class ConvertException : Exception
    {
        public string FieldStringValue { get; }
        public Type FieldType { get; }
        public string FieldName { get; }

        public ConvertException(string from, Type destinationType, string errorMessage)
            : this(from, destinationType, null, errorMessage, null) { }

        /// <summary>
        /// Example: "abc", Int32, field "Age" and message "Bad" give "Error converting 'abc' to
        /// type Int32 in field 'Age'. Bad"; a null type leaves the type name empty.
        /// </summary>
        public ConvertException(string from, Type destinationType, string fieldName, string errorMessage, Exception innerException)
            : base($"Error converting '{from}' to type {destinationType?.Name}{(fieldName == null ? "" : $" in field '{fieldName}'")}. {errorMessage}", innerException)
        {
            FieldStringValue = from;
            FieldType = destinationType;
            FieldName = fieldName;
        }
    }
}
