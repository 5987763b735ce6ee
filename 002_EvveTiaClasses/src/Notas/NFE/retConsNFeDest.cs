/*
 * Response with root retConsNFeDest: status fields as strings plus a list of ret entries.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    [XmlRoot(ElementName = "retConsNFeDest", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class retConsNFeDest {
        [XmlAttribute]
        public string versao { get; set; }

        public string tpAmb { get; set; }

        public string verAplic { get; set; }

        public string cStat { get; set; }

        public string xMotivo { get; set; }

        public string dhResp { get; set; }

        public string indCont { get; set; }

        public string ultNSU { get; set; }

        /// <summary>
        /// An empty element name falls back to the member name, so each item is a repeated ret
        /// element with no wrapper around the list.
        /// </summary>
        [XmlElement("")]
        public List<ret> ret { get; set; }

        /// <summary>
        /// The list is created up front, so a response without ret elements still gives an empty
        /// list rather than null.
        /// </summary>
        public retConsNFeDest() {
            ret = new List<ret>();
        }
    }
}
