/*
 * Maps an event reply rooted at retEvento. The constructor creates infEvento and Signature up
 * front, so both stay non-null after deserialization even when the XML lacks them.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE

{
    [XmlRootAttribute(Namespace = "http://www.portalfiscal.inf.br/nfe", ElementName = "retEvento", DataType = "string")]
    public class retEvento
    {
        [XmlAttributeAttribute()]
        public string versao { get; set; }
        public infEvento2 infEvento { get; set; }
        public Signature Signature { get; set; }

        public retEvento()
        {
            this.infEvento = new infEvento2();

            this.Signature = new Signature();
        }
    }
}
