/*
 * Carries the signature algorithm, serialized as an Algorithm attribute.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    public class SignatureMethod
    {
        [XmlAttributeAttribute()]
        public string Algorithm { get; set; }
    }
}
