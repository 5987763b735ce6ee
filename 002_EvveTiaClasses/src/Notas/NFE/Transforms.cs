/*
 * Lists transforms as repeated Transform elements with no wrapping element.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    public class Transforms
    {
        [XmlElement("")]
        public List<Transform> Transform { get; set; }
    }
}
