/*
 * Request body with root distDFeInt, holding a distNSU block. XmlSerializer calls each
 * ShouldSerialize method and leaves out the matching element when it returns false.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    [XmlRoot(ElementName = "distDFeInt", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class distDFeInt {
        [XmlAttribute]
        public string versao { get; set; }

        public string tpAmb { get; set; }

        public string cUFAutor { get; set; }

        public string CNPJ { get; set; }

        public string CPF { get; set; }

        /// <summary>
        /// CPF is written only when it is neither null nor empty, so a request that carries only
        /// CNPJ has no CPF element.
        /// </summary>
        public bool ShouldSerializeCPF() {
            return CPF != null && CPF != string.Empty;
        }

        public distNSU distNSU { get; set; }
    }

    public class distNSU {
        /// <summary>
        /// Each of the three NSU fields is written only when non-empty; for example, setting only
        /// ultNSU yields a distNSU element with just that child.
        /// </summary>
        public bool ShouldSerializeultNSU() {
            return ultNSU != null && ultNSU != string.Empty;
        }

        public string ultNSU { get; set; }

        public bool ShouldSerializeconsNSU() {
            return consNSU != null && consNSU != string.Empty;
        }

        public string consNSU { get; set; }

        public bool ShouldSerializeNSU() {
            return NSU != null && NSU != string.Empty;
        }

        public string NSU { get; set; }
    }
}
