/*
 * Maps the download service reply, rooted at retDownloadNFe in the NF-e namespace. Each retNFe
 * element becomes one list item, with no wrapper element around them.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE

{
    [XmlRootAttribute(Namespace = "http://www.portalfiscal.inf.br/nfe", ElementName = "retDownloadNFe", DataType = "string")]
    public class retDownloadNFe
    {
        [XmlAttributeAttribute()]
        public string versao { get; set; }
        public string tpAmb { get; set; }
        public string verAplic { get; set; }
        public string cStat { get; set; }
        public string xMotivo { get; set; }
        public string dhResp { get; set; }
        [XmlElement("")]
        public List<retNFe> retNFe { get; set; }
    }
}
