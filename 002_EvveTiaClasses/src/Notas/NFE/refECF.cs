/*
 * refECF reference made of the mod, nECF and nCOO strings.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class refECF
    {
        public string mod { get; set; }
        public string nECF { get; set; }
        public string nCOO { get; set; }
    }
}
