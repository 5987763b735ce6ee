/*
 * Root enviNFe batch: a versao attribute, idLote, an optional indSinc, and any number of NFe
 * elements written in sequence without a wrapper.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    [XmlRoot(ElementName = "enviNFe", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class enviNFe
    {
        [XmlAttribute("versao")]
        public string versao { get; set; }
        public string idLote { get; set; }
        public string indSinc { get; set; }
        [XmlElement("")]
        public List<NFe> NFe { get; set; }

        public enviNFe()
        {
            List<NFe> oNFe = new List<NFe>();
            this.NFe = oNFe;
        }

        /// <summary>
        /// indSinc is omitted only when null; an empty string still produces an empty element.
        /// </summary>
        public bool ShouldSerializeindSinc()
        {
            return indSinc != null;
        }
    }
}
