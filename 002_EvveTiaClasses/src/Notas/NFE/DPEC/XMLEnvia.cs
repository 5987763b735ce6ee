/*
 * XML-serializable classes for an envDPEC root in the portalfiscal NFe namespace. envDPEC holds a
 * versao attribute and one infDPEC, which holds an Id attribute, an ideDec and a list of resNFe.
 */
namespace EvveTia.Classes.Notas.NFE.DPEC
{
    using System.Collections.Generic;
    using System.Xml.Serialization;

    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://www.portalfiscal.inf.br/nfe", ElementName="envDPEC", DataType="string")]
    public class envDPEC {
        [System.Xml.Serialization.XmlAttribute()]
        public string versao { get; set; }
        public infDPEC infDPEC { get; set; }
        public envDPEC()
        {
        }
    }

    public class infDPEC {
        
        [System.Xml.Serialization.XmlAttribute()]
        public string Id { get; set; }
        
        public ideDec ideDec { get; set; }

        /// <summary>
        /// XmlElement on the list writes its items as repeated elements under infDPEC, with no
        /// wrapping list element.
        /// </summary>
        [System.Xml.Serialization.XmlElement("")]
        public List<resNFe> resNFe { get; set; }

        /// <summary>
        /// Both children are created up front, so callers can fill ideDec and add to resNFe without
        /// null checks.
        /// </summary>
        public infDPEC()
        {
            ideDec _ideDec = new ideDec();
            ideDec = _ideDec;
            List<resNFe> _resNFe = new List<resNFe>();
            resNFe = _resNFe;
        }
    }
}
