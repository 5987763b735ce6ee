using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;


using log4net;

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>
    /// Implements a basic IValuesExtractor on a collection of FieldBases 
    /// </summary>
    public abstract class StringValueExtractorBase : IValuesExtractor
    {
        #region constructors

        protected StringValueExtractorBase()
        {
        }

        /// <summary>
        /// A culture name that cannot be resolved falls back to the current culture. Under a
        /// debugger the lookup exception propagates instead.
        /// </summary>
        protected StringValueExtractorBase(string converterCulture)
        {
            CultureInfo cultureInfo = CultureInfo.CurrentCulture;
            if (!String.IsNullOrWhiteSpace(converterCulture))
            {
                try
                {
                    cultureInfo = CultureInfo.GetCultureInfo(converterCulture?.Trim());
                }
                catch
                {
                    if (System.Diagnostics.Debugger.IsAttached)
                        throw;
                }
            }
            ConversionCultureInfo = cultureInfo;
        }
        #endregion

        public abstract void Init();

        #region implementation

        protected abstract void Parse(string s);

        private object[] m_Values = null;
        /// <summary>
        /// The value slots are allocated once, from the field count at the first record. Fields
        /// must be complete before then.
        /// </summary>
        public virtual void SetObject(object o)
        {
            string s = o == null ? null : o.ToString();

            // Initialize the output value slots
            if (m_Values == null) m_Values = new object[Fields.Count];
            // Every slot is cleared so values from the previous record never carry over to a
            // shorter or blank one.
            for (int i = 0; i < m_Values.Length; i++) m_Values[i] = null;

            // Abort if the source record is blank.
            if (String.IsNullOrWhiteSpace(s)) return;


            // Blank records skip Parse and leave every value null.
            Parse(s);
        }

        public virtual int GetFieldCount() { return Fields.Count; }

        /// <summary>Gets the field base at this index.</summary>
        public FieldBase GetField(int index) { return Fields[index]; }

        /// <summary>Gets the index of the field with this name (case-insensitive), or -1 if there is none.</summary>
        /// <param name="name">The field name.</param> <returns>The field index.</returns>
        public int GetFieldIndex(string name)
        {
            if (String.IsNullOrWhiteSpace(name)) return -1;
            int x = 0;
            foreach (FieldBase fs in Fields)
            {
                // The match ignores case. With duplicate names, the first match wins.
                if (String.Compare(fs.FieldName, name, true) == 0)
                    return x;
                x++;
            }
            return -1;
        }

        /// <summary>Gets the label for the port display (or returns property name if there is no label).</summary>
        /// <param name="index">The object index.</param>  <returns>The property label, or property name.</returns>
        public virtual string GetFieldCaption(int index)
        {
            FieldBase f = GetField(index);
            return String.IsNullOrEmpty(f.FieldCaption) ? f.FieldName : f.FieldCaption;
        }

        /// <summary>Gets the <see cref="Type"/> of the property at this index.</summary>
        /// <param name="index">The object index.</param> <returns>The prop type.</returns>
        /// <exception cref="ArgumentOutOfRangeException">If index is out of range.</exception>
        public virtual Type GetFieldType(int index)
        {
            FieldBase f = GetField(index);
            return f.FieldType;
        }

        /// <summary>Gets the value at this index as an object.</summary>
        /// <param name="index">The value index.</param> <returns>The value.</returns>
        /// <exception cref="ArgumentOutOfRangeException">If index is out of range.</exception>
        public virtual object GetValue(int index)
        {
            return m_Values[index];
        }

        protected virtual void SetFieldValue(int index, string value)
        {
            // Values past the last defined field are ignored, so extra columns in a record are
            // dropped.
            if (index < Fields.Count)
                m_Values[index] = Fields[index].GetValueFromString(value);
        }

        #endregion
        /// <summary>
        /// The current culture is used when the parameterless constructor runs.
        /// </summary>
        protected CultureInfo ConversionCultureInfo = CultureInfo.CurrentCulture;

        public List<FieldBase> Fields { get; set; } = new List<FieldBase>();
        public List<string> ReservedFieldNames { get; set; } = new List<string>();

        protected bool IsReservedFieldName(string fieldName)
        {
            // Case insensitive comparisons
            return ReservedFieldNames.Any(f => String.Compare(f, fieldName, true) == 0);
        }
    }
}
