/*
 * Pairs a schema attribute with one nested nfeProc element.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    public class procNFe
    {
        [XmlAttributeAttribute()]
        public string schema { get; set; }
        public nfeProc nfeProc { get; set; }
    }
}
