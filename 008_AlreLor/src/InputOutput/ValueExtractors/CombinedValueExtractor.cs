/*
 * Merges the columns of several keyed extractors into one column list and then serves values from
 * whichever single extractor is made active. Init walks all extractors position by position and
 * keeps each column name once, ignoring case. SetActiveValueExtractor then builds a map from each
 * merged column to the active extractor's own index, and SetObject hands the current object to
 * that extractor. Init must run before activation, and activation before SetObject or GetValue,
 * because each step reads the arrays or the extractor set by the step before.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace AlreLor.InputOutput.ValueExtractors
{
    public class CombinedValueExtractor : IValuesExtractor
    {
        private string[] m_FieldNames = null;
        private Type[] m_FieldTypes = null;

        /// <summary>
        /// Chosen by SetActiveValueExtractor and null until then; a failed lookup also leaves it
        /// null, since TryGetValue writes its out argument either way.
        /// </summary>
        private IValuesExtractor m_ActiveVE;
        /// <summary>
        /// Same length as m_FieldNames; entry i is the active extractor's own index for merged
        /// column i, or -1 when it has no column of that name.
        /// </summary>
        private int[] m_FieldNamesToActiveVeMap;

        private object m_Object = null;
        public ConcurrentDictionary< string, IValuesExtractor > ValueExtractors { get; set; }

        public virtual int GetFieldCount()
        {
            return m_FieldNames.Length;
        }

        public int GetFieldIndex(string name)
        {
            if (string.IsNullOrWhiteSpace(name))
                return -1;


            // Names are compared ignoring case, so "ID" finds "Id"; Init keeps each name only
            // once, so at most one column can match.
            for (int i = 0; i < m_FieldNames.Length; i++)
                if (String.Compare(m_FieldNames[i], name, true) == 0)
                    return i;
            
            return -1;
        }

        public string GetFieldCaption(int index)
        {
            if (index < m_FieldNames.Length)
            {
                return m_FieldNames[index];
            }
            throw new IndexOutOfRangeException(String.Format("Index out of range in GetFieldCaption({0}). Max index {1}.", index, m_FieldNames.Length));
        }

        public Type GetFieldType(int index)
        {
            if (index< m_FieldTypes.Length)
            {
                return m_FieldTypes[index];
            }
            throw new IndexOutOfRangeException(String.Format("Index out of range in GetFieldType({0}). Max index {1}.", index, m_FieldNames.Length));
        }

        public object GetValue(int index)
        {
            if (index < m_FieldTypes.Length)
            {
                // Translates the merged index into the active extractor's own numbering before
                // reading.
                int internalindex = m_FieldNamesToActiveVeMap[index];
                if (internalindex < 0)
                    return null;
                return m_ActiveVE.GetValue(internalindex);
            }
            throw new IndexOutOfRangeException(String.Format("Index out of range in GetFieldCaption({0}). Max index {1}.", index, m_FieldNames.Length));
        }

        public void Init()
        {
            List<string> fieldNames = new List< string>();
            List<Type> fieldTypes = new List<Type>();
            int currentVeIndex = 0;
            bool someMore = true;
            // Each pass takes column currentVeIndex from every extractor that has that many
            // columns, so names are gathered round by round: A = [Id, Name] and B = [id, Date,
            // Size] give Id (B's "id" is a duplicate when case is ignored), then Name and Date,
            // then Size. The loop stops after a pass in which no extractor had a column left, and
            // an empty dictionary yields no columns.
            while (someMore)
            {
                someMore = false;
                foreach ( KeyValuePair< string, IValuesExtractor > vePair in ValueExtractors)
                {
                    IValuesExtractor ve = vePair.Value;
                    int veFieldIndex = ve.GetFieldCount();
                    if (veFieldIndex <= currentVeIndex)
                        continue;
                    someMore = true;
                    string fldName = ve.GetFieldCaption(currentVeIndex);
                    Type fldType = ve.GetFieldType(currentVeIndex);
                    // When several extractors share a name, the type kept is the one from the
                    // extractor that supplied the name first.
                    if (!(fieldNames.Any(x => string.Compare(x, fldName, true) == 0)))
                    {
                        fieldNames.Add(fldName);
                        fieldTypes.Add(fldType);
                    }
                }
                ++currentVeIndex;
            }

            m_FieldNames = fieldNames.ToArray();
            m_FieldTypes = fieldTypes.ToArray();
        }

        public bool SetActiveValueExtractor(string key)
        {
            // The map is rebuilt from m_FieldNames, so this must follow Init; an unknown key
            // returns false and leaves the previous map in place.
            if (ValueExtractors.TryGetValue(key, out m_ActiveVE)) {
                m_FieldNamesToActiveVeMap = new int[m_FieldNames.Length];
                for (int i = 0; i < m_FieldNamesToActiveVeMap.Length; i++)
                {
                    // Every merged column is looked up by name in the active extractor; one it
                    // lacks maps to -1 and reads as null.
                    m_FieldNamesToActiveVeMap[i] = m_ActiveVE.GetFieldIndex(m_FieldNames[i]);
                }
                return true;
            }
            return false;
        }

        public void SetObject(object o)
        {
            // Only the active extractor is given the object.
            m_ActiveVE.SetObject(o);
            m_Object = o;
        }
    }
}
