/*
 * Lays the columns of an ordered list of extractors side by side, appends calculated fields after
 * them, and routes each value read to the extractor that owns the column. Init initialises every
 * inner extractor, gives repeated names a numeric suffix, and records for each column its source
 * extractor and that extractor's own index. Indices below the extractor column count go to those
 * sources, and higher ones select a calculated field, which is computed from this composite and
 * the current object. SetObject feeds only the main extractor. Init must run before any field
 * lookup, because the other methods read the arrays it fills.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace AlreLor.InputOutput.ValueExtractors
{
    public class CompositeValueExtractor : IValuesExtractor
    {
        private string[] m_FieldNames = null;
        private Type[] m_FieldTypes = null;
        /// <summary>
        /// Parallel to m_FieldNames: column i is read from m_FieldValueExtractor[i] at index
        /// m_FieldInternalIndexeInValueExtractor[i].
        /// </summary>
        private IValuesExtractor[] m_FieldValueExtractor = null;
        private int[] m_FieldInternalIndexeInValueExtractor = null;


        public List< IValuesExtractor > ValueExtractors { get; set; } = new List< IValuesExtractor >();
        public List< CalculatedField > CalculatedFields { get; set; } = new List<CalculatedField>();

        /// <summary>
        /// Position in ValueExtractors of the extractor that SetObject feeds; it is 0, the first
        /// extractor, unless SetMainValueExtractor changes it.
        /// </summary>
        private int m_MainValueExtractor = 0;
        /// <summary>
        /// Calculated fields follow the extractor columns: three extractor columns and two
        /// calculated fields give a count of 5, with the calculated ones at indices 3 and 4.
        /// </summary>
        public virtual int GetFieldCount()
        {
            if (CalculatedFields.Count == 0)
                return m_FieldNames.Length;
            return m_FieldNames.Length + CalculatedFields.Count;
        }

        public int GetFieldIndex(string name)
        {
            if (string.IsNullOrWhiteSpace(name))
                return -1;


            for (int i = 0; i < m_FieldNames.Length; i++)
                if (String.Compare(m_FieldNames[i], name, true) == 0)
                    return i;
            if (CalculatedFields.Count == 0)
                return -1;
            // Calculated names are matched case-sensitively, unlike the extractor columns above,
            // and their index is offset past the extractor columns.
            for (int i = 0; i < CalculatedFields.Count; i++)
                if (CalculatedFields[i].FieldName == name)
                    return m_FieldNames.Length +  i;
            return -1;
        }

        public string GetFieldCaption(int index)
        {
            if (index < m_FieldNames.Length)
            {
                return m_FieldNames[index];
            }
            if (CalculatedFields.Count>0)
                return CalculatedFields[index - m_FieldNames.Length].FieldName;
            throw new IndexOutOfRangeException(String.Format("Index out of range in GetFieldCaption({0}). Max index {1}.", index, m_FieldNames.Length + CalculatedFields.Count));
        }

        public Type GetFieldType(int index)
        {
            if (index< m_FieldTypes.Length)
            {
                return m_FieldTypes[index];
            }
            if (CalculatedFields.Count > 0)
                return CalculatedFields[index - m_FieldNames.Length].FieldType;

            throw new IndexOutOfRangeException(String.Format("Index out of range in GetFieldType({0}). Max index {1}.", index, m_FieldNames.Length + CalculatedFields.Count));
        }

        private object m_Object = null;

        public object GetValue(int index)
        {
            if (index < m_FieldTypes.Length)
            { 
                // Delegates to the owning extractor in that extractor's own numbering, so the same
                // source index can appear for columns that come from different extractors.
                return m_FieldValueExtractor[index].GetValue(m_FieldInternalIndexeInValueExtractor[index]);
            }
            if (CalculatedFields.Count > 0)
                return CalculatedFields[index - m_FieldNames.Length].Calculate(this, m_Object);
            throw new IndexOutOfRangeException(String.Format("Index out of range in GetFieldCaption({0}). Max index {1}.", index, m_FieldNames.Length + CalculatedFields.Count));
        }

        public void Init()
        {
            List<string> fieldNames = new List< string>();
            List<Type> fieldTypes = new List<Type>();
            List< IValuesExtractor > fieldValueExtractor = new List<IValuesExtractor>();
            List< int > fieldValueExtractorInternalIndex = new List<int>();
            foreach (IValuesExtractor vee in ValueExtractors)
            {
                vee.Init();
                int fieldCount = vee.GetFieldCount();
                for (int j = 0; j < fieldCount; j++)
                {
                    string name = vee.GetFieldCaption(j);
                    string nameToUse = name;
                    int ch = 1;
                    // The comparison is exact and case-sensitive. A second "Name" becomes "Name1",
                    // and a third tries "Name1", finds it taken and becomes "Name2"; "name" and
                    // "Name" both stay as they are.
                    while (fieldNames.Any(x => x == nameToUse ))
                    {
                        nameToUse = string.Format("{0}{1}", name, ch);
                        ++ch;
                    }

                    fieldNames.Add(nameToUse);
                    fieldTypes.Add(vee.GetFieldType(j));
                    fieldValueExtractor.Add(vee);
                    fieldValueExtractorInternalIndex.Add(j);
                }

            }
            // Calculated field names are checked only against the extractor columns, and they are
            // renamed in place on the CalculatedField objects, so callers see the suffixed names
            // afterwards.
            if (CalculatedFields != null) {
                foreach (CalculatedField cf in CalculatedFields)
                {
                    string name = cf.FieldName;
                    int ch = 1;
                    while (fieldNames.Any(x => x == name))
                    {
                        name = string.Format("{0}{1}", cf.FieldName, ch);
                        ++ch;
                    }
                    cf.FieldName = name;
                }
            }

            m_FieldNames = fieldNames.ToArray();
            m_FieldTypes = fieldTypes.ToArray();
            m_FieldValueExtractor = fieldValueExtractor.ToArray();
            m_FieldInternalIndexeInValueExtractor = fieldValueExtractorInternalIndex.ToArray();
        }

        private void SetMainValueExtractor(IValuesExtractor valueExtracotr)
        {
            // Finds the position by reference equality, counting extractors until the match.
            int i = 0;
            foreach (IValuesExtractor vee in ValueExtractors)
            {
                if (vee == valueExtracotr)
                {
                    break;
                }
                ++i;
            }
            m_MainValueExtractor = i;
        }

        public void SetObject(object o)
        {
            // Only the main extractor receives the object; the other extractors are not given it,
            // and the composite keeps its own copy for calculated fields.
            ValueExtractors[m_MainValueExtractor].SetObject(o);
            m_Object = o;
        }
    }
}
