/*
 * Root envEvento element: versao becomes an attribute, IdLote an element, and evento a flat run of
 * evento elements.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    [XmlRoot(ElementName = "envEvento", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class envEvento
    {
        [XmlAttribute]
        public string versao { get; set; }
        public string IdLote { get; set; }
        /// <summary>
        /// XmlElement on a list drops the wrapper element, and the empty name falls back to the
        /// member name.
        /// </summary>
        [XmlElement("")]
        public List<evento> evento { get; set; }
        public envEvento()
        {
            this.evento = new List<evento>();
        }
    }
}
