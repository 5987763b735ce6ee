/*
 * Root NFe element in a fixed XML namespace, holding infNFe and an optional Signature.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    [XmlRoot(ElementName = "NFe", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class NFe
    {
        public infNFe infNFe { get; set; }
        public Signature Signature { get; set; }
        /// <summary>
        /// Pre-creates infNFe so callers can fill it at once; Signature stays null and is omitted.
        /// </summary>
        public NFe()
        {
            infNFe infNFe = new infNFe();
            this.infNFe = infNFe;
        }
    }
}
