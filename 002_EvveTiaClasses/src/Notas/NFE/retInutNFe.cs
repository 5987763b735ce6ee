/*
 * Maps the retInutNFe root in the NF-e namespace: a versao attribute plus one infInut element.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE

{
    [XmlRootAttribute(Namespace = "http://www.portalfiscal.inf.br/nfe", ElementName = "retInutNFe", DataType = "string")]
    public class retInutNFe
    {
        [XmlAttributeAttribute()]
        public string versao { get; set; }
        public infInut infInut { get; set; }
    }
}
