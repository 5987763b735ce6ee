/*
 * KeyInfo element, with Id written as an XML attribute and X509Data as a child element.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class KeyInfo
    {
        [XmlAttribute("Id")]
        public string Id { get; set; }
        public X509Data X509Data { get; set; }
    }
}
