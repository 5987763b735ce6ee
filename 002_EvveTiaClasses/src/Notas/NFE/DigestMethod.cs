/*
 * XmlSerializer writes Algorithm as an XML attribute, not as a child element.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    public class DigestMethod {
        [XmlAttribute]
        public string Algorithm { get; set; }
    }
}
