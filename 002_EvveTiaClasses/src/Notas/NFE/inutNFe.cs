/*
 * Root inutNFe element with a versao attribute and one infInut child.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    [XmlRoot(ElementName = "inutNFe", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class inutNFe
    {
        [XmlAttribute]
        public string versao { get; set; }
        public infInut infInut { get; set; }
        /// <summary>
        /// infInut is created here so callers can fill it directly.
        /// </summary>
        public inutNFe()
        {
            this.infInut = new infInut();
        }
    }

}
