/*
 * Maps the reply to a status query, bound to the retConsSitNFe root in the NF-e namespace so
 * DeserializarNFe can read it. Both lists are unwrapped, so each protNFe or procEventoNFe element
 * in the reply becomes one item.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE

{
    [XmlRootAttribute(Namespace = "http://www.portalfiscal.inf.br/nfe", ElementName = "retConsSitNFe", DataType = "string")]
    public class retConsSitNFe
    {
        [XmlAttributeAttribute()]
        public string versao { get; set; }
        public string tpAmb { get; set; }
        public string verAplic { get; set; }
        public string cStat { get; set; }
        public string xMotivo { get; set; }
        public string cUF { get; set; }
        public string dhRecbto { get; set; }
        public string chNFe { get; set; }
        [XmlElement("")]
        public List<protNFe> protNFe { get; set; }
        [XmlElement("")]
        public List<procEvento> procEventoNFe { get; set; }
    }
}
