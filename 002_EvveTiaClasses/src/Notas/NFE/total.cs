using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE

{
    /// <summary>
    /// The element names are set by attributes, so the output uses ISSQNtot and retTrib, not
    /// the property names.
    /// </summary>
    public class total
    {
        public ICMSTot ICMSTot { get; set; }
        [XmlElement("ISSQNtot")]
        public ISSQNtot ISSQNTot { get; set; }
        [XmlElement("retTrib")]
        public retTrib RetTrib { get; set; }
    }
}
