/*
 * Response with root retDistDFeInt: status and NSU strings plus a lot of docZip items. Both
 * constructors create their children up front, so a response without a lot still gives an empty
 * docZip list.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    [XmlRoot(ElementName = "retDistDFeInt", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class retDistDFeInt {
        [XmlAttribute]
        public string versao { get; set; }

        public string tpAmb { get; set; }

        public string verAplic { get; set; }

        public string cStat { get; set; }

        public string xMotivo { get; set; }

        public string dhResp { get; set; }

        public string ultNSU { get; set; }

        public string maxNSU { get; set; }

        public loteDistDFeInt loteDistDFeInt { get; set; }

        public retDistDFeInt() {
            loteDistDFeInt = new loteDistDFeInt();
        }
    }

    public class loteDistDFeInt {
        /// <summary>
        /// Items appear as repeated docZip elements directly under loteDistDFeInt, with no extra
        /// wrapper.
        /// </summary>
        [XmlElement("docZip")]
        public List<docZip> docZip { get; set; }

        public loteDistDFeInt() {
            docZip = new List<docZip>();
        }
    }
}
