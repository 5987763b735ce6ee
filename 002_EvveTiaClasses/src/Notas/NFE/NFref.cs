/*
 * Reference group with three members: the refNFe string, refNF and refECF.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class NFref
    {
        public string refNFe { get; set; }
        public refNF refNF { get; set; }
        public refECF refECF { get; set; }
    }
}
