/*
 * PIS container with four child slots. XmlSerializer skips null slots, so filling one slot emits a
 * single child element.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class PIS
    {
        [XmlElement(ElementName = "PISAliq", Type = typeof(PISAliq))]
        public PISAliq PISAliq { get; set; }
        /// <summary>
        /// The PISQtde type is written under the element name PISQtd.
        /// </summary>
        [XmlElement(ElementName = "PISQtd", Type = typeof(PISQtde))]
        public PISQtde PISQtd { get; set; }
        [XmlElement(ElementName = "PISNT", Type = typeof(PISNT))]
        public PISNT PISNT { get; set; }
        [XmlElement(ElementName = "PISOutr", Type = typeof(PISOutr))]
        public PISOutr PISOutr { get; set; }
    }
}
