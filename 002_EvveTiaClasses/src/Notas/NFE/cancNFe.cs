/*
 * Root cancNFe in the NFe namespace with versao as an attribute; the constructor creates infCanc
 * so a new instance can be filled directly.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    [XmlRoot(ElementName = "cancNFe", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class cancNFe {
        [XmlAttribute]
        public string versao { get; set; }

        public infCanc infCanc { get; set; }

        public cancNFe() {
            var infCanc = new infCanc();

            this.infCanc = infCanc;
        }
    }
}
