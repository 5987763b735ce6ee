#region Includes

using System;
using System.Collections.Generic;
using System.Linq;

#endregion Includes

namespace AlreLor.InputOutput.ValueExtractors
{
    /// <summary>
    /// Class used for extracting values from a dictionary of objects
    /// </summary>
    public class DictionaryExtractor : IValuesExtractor
    {
        #region Public Properties

        /// <summary>
        /// Returns if the parser is properly initialized
        /// or not
        /// </summary>
        public bool isInitialized
        {
            get { return m_keyNames != null; }
        }

        #endregion Public Properties

        #region Non-Public Properties Fields

        Dictionary<string, object> m_dict = null;
        public string[] m_keyNames = null;
        public Type[] m_valueTypes = null;

        #endregion Non-Public Properties Fields

        #region Non-Public Interface IValuesExtractor Functions

        int IValuesExtractor.GetFieldCount()
        {
            return m_keyNames.Length;
        }

        string IValuesExtractor.GetFieldCaption(int index)
        {
            return m_keyNames[index];
        }

        public int GetFieldIndex(string name)
        {
            int i = 0;
            foreach (string keyName in m_keyNames)
            {
                // Names match case-insensitively and the first match wins, so "NAME" finds "Name".
                if (String.Compare(keyName, name, true) == 0)
                    return i;

                if (keyName == name)
                    return i;

                i++;
            }

            return -1;
        }

        Type IValuesExtractor.GetFieldType(int index)
        {
            return m_valueTypes[index];
        }

        void IValuesExtractor.Init()
        {
        }

        #endregion Non-Public Interface IValuesExtractor Functions

        #region Constructors

        /// <summary>
        /// Only names are known here, so every field is reported as string and values come later
        /// through SetObject.
        /// </summary>
        public DictionaryExtractor(string[] keyNames)
        {
            m_keyNames = keyNames;
            m_valueTypes = new Type[m_keyNames.Length];
            for (int x = 0; x < m_valueTypes.Length; x++)
                m_valueTypes[x] = typeof(string);
        }
        public DictionaryExtractor(Dictionary<string, object> initDict)
        {
            // Field positions follow the key enumeration order at construction and stay fixed when
            // SetObject swaps in another dictionary.
            m_keyNames = initDict.Keys.ToArray();
            m_valueTypes = new Type[m_keyNames.Length];

            for (int x = 0; x < m_valueTypes.Length; x++)
            {
                object val = initDict[m_keyNames[x]];
                // A null value has no runtime type, so that field is reported as string.
                if (val == null) m_valueTypes[x] = typeof(string);
                else m_valueTypes[x] = val.GetType();
            }

            m_dict = initDict;
        }

        #endregion Constructors

        /// <summary>
        /// Sets a dictionary of String Key / Object values
        /// </summary>
        public void SetObject(object o)
        {
            if (o == null) m_dict = null;
            // Any object that is not this exact dictionary type yields null here.
            Dictionary<string, object> dict = o as Dictionary<string, object>;
            m_dict = dict;
        }

        /// <summary>
        /// Clears all the Dictionary values
        /// </summary>
        public void ClearValues()
        {
            // Keys are copied to a list first, because assigning through the indexer while
            // enumerating Keys would invalidate the enumerator and throw.
            foreach (var keyName in m_dict.Keys.ToList())
                m_dict[keyName] = null;
        }

        /// <summary>
        /// Gets the object for the key name at the given index;
        /// returns null if the key is not found or
        /// if no object is associated with said key
        /// </summary>
        /// <param name="index">Index of the key name.</param>
        public object GetValue(int index)
        {

            object result = null;
            // A key missing from the current dictionary leaves result null, the same as a key
            // holding null.
            m_dict.TryGetValue(m_keyNames[index],out result);
            return result;
        }
    
    }
}
