/*
 * Exposes the public instance properties of a type as indexed fields, giving each field's name,
 * type and value read from a current object. ObjectType must be set and Init called before any
 * field query. SetObject supplies the instance that GetValue reads; until then, values come back
 * null.
 */
using System;

using System.Reflection;

namespace AlreLor.InputOutput.ValueExtractors
{
    public class ObjectPropertiesValueExtractor : IValuesExtractor
    {
        public Type ObjectType { get; set; } = null;

        PropertyInfo[] m_Fields = null;

        object m_Object = null;


        #region Constructors
        public ObjectPropertiesValueExtractor() { }

        public ObjectPropertiesValueExtractor(Type t)
        {
            ObjectType = t;
            Init();
        }



        #endregion

        #region Interface

        public int GetFieldCount()
        {
            return m_Fields.Length;
        }

        public string GetFieldCaption(int index)
        {
            return m_Fields[index].Name;
        }

        public Type GetFieldType(int index)
        {
            return m_Fields[index].PropertyType;
        }

        public object GetValue(int index)
        {
            if (m_Object == null) return null;
            else return m_Fields[index].GetValue(m_Object);
        }

        #endregion

        #region "self" Members


        public void Init()
        {
            // The field indexes used by every other method are positions in this array.
            m_Fields = ObjectType.GetProperties(BindingFlags.Instance | BindingFlags.Public);
        }

        public void SetObject(object o)
        {
            m_Object = o;
        }
        #endregion

        /// <summary>
        /// Names are matched ignoring case, and -1 is returned when no property matches.
        /// </summary>
        public int GetFieldIndex(string name)
        {         
            int i = 0;
            foreach (PropertyInfo p in m_Fields)
            {
                if (string.Compare(p.Name, name, true) == 0) return i;
                ++i;
            }

            return -1;
        }
    }
}
