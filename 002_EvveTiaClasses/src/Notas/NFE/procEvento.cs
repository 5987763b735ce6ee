/*
 * Root procEvento element pairing an evento with its retEvento under a versao attribute.
 */
using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    [XmlRoot(ElementName = "procEvento", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class procEvento
    {
        [XmlAttribute]
        public string versao { get; set; }
        public evento evento { get; set; }
        public retEvento retEvento { get; set; }
    }
}
