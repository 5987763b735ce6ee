/*
 * A single transform step, with its Algorithm written as an attribute.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    public class Transform
    {
        [XmlAttributeAttribute()]
        public string Algorithm { get; set; }
    }
}
