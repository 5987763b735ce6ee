/*
 * Request body with root consNFeDest: versao is written as an attribute, and the other strings as
 * child elements in declaration order. XmlSerializer omits any that are null.
 */
using System.Xml;
using static EvveTia.Geral;

namespace EvveTia.Classes.Notas.NFE {
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "http://www.portalfiscal.inf.br/nfe", ElementName = "consNFeDest", DataType = "string")]
    public class consNFeDest {
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string versao { get; set; }

        public string tpAmb { get; set; }
      
        public string xServ { get; set; }
       
        public string CNPJ { get; set; }
       
        public string indNFe { get; set; }

        public string indEmi { get; set; }

        public string ultNSU { get; set; }
    }
}
