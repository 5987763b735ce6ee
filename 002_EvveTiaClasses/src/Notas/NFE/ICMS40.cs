/*
 * Minimal ICMS40 group with only the orig and CST strings.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class ICMS40
    {
        public string orig { get; set; }
        public string CST { get; set; }
    }
}
