/*
 * ICMSSN102 group holding just the orig and CSOSN strings.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMSSN102
    {
        public string orig { get; set; }
        public string CSOSN { get; set; }
    }
}
