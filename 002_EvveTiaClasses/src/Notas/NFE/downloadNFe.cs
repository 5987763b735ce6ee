/*
 * Request body with root downloadNFe: versao is an attribute, and tpAmb, xServ, CNPJ and chNFe are
 * child elements in that order.
 */
using System.Xml;
using static EvveTia.Geral;

namespace EvveTia.Classes.Notas.NFE {
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "http://www.portalfiscal.inf.br/nfe", ElementName = "downloadNFe", DataType = "string")]
    public class downloadNFe {
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string versao { get; set; }

        public string tpAmb { get; set; }

        public string xServ { get; set; }

        public string CNPJ { get; set; }

        public string chNFe { get; set; }
    }
}
