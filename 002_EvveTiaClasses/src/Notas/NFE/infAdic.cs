/*
 * Two text members, each written only when it carries non-blank text.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class infAdic
    {
        public string infAdFisco { get; set; }
        public string infCpl { get; set; }

        /// <summary>
        /// Null, empty or whitespace-only values such as "   " fail this test, so the element is
        /// omitted.
        /// </summary>
        public bool ShouldSerializeinfAdFisco()
        {
            return infAdFisco != null && infAdFisco.Trim().Length > 0;
        }

        public bool ShouldSerializeinfCpl()
        {
            return infCpl != null && infCpl.Trim().Length > 0;
        }
    }
}
