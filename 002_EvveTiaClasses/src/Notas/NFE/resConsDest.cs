/*
 * Shape of one destination note: NSU is an XML attribute, dEmi and dhRecbto are DateTime, vNF is
 * decimal, and the rest are strings. NFeDestinadas binds these fields to table columns.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    public class resConsDest {
        [XmlAttribute]
        public string NSU { get; set; }

        public string chNFe { get; set; }

        public string CNPJ { get; set; }

        public string xNome { get; set; }

        public string IE { get; set; }

        public DateTime dEmi { get; set; }

        public string tpNF { get; set; }

        public decimal vNF { get; set; }

        public string digVal { get; set; }

        public DateTime dhRecbto { get; set; }

        public string cSitNFe { get; set; }

        public string cSitConf { get; set; }
    }
}
