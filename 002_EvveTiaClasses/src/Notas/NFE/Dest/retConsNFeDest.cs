/*
 * XML-serializable reply root retConsNFeDest in the portalfiscal NFe namespace, with a versao
 * attribute, text fields for status and last NSU, and a list of ret entries.
 */
using System.Xml.Serialization;
using System.Collections.Generic;

namespace EvveTia.Classes.Notas.NFE.Dest
{
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "http://www.portalfiscal.inf.br/nfe", ElementName = "retConsNFeDest", DataType = "string")]
    public class retConsNFeDest
    {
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
        /// XmlElement makes ret entries appear as repeated elements, with no wrapper.
        /// </summary>
        [XmlElement("")]
        public List<ret> ret { get; set; }

        /// <summary>
        /// ret starts empty, so it is not null when no entries are read.
        /// </summary>
        public retConsNFeDest()
        {
            ret = new List<Dest.ret>();
        }
    }

}
