/*
 * Request body with root consReciNFe: versao as an attribute, then tpAmb and nRec as child
 * elements.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    [XmlRoot(ElementName = "consReciNFe", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class consReciNFe {
        [XmlAttribute]
        public string versao { get; set; }

        public string tpAmb { get; set; }

        public string nRec { get; set; }
    }
}
