/*
 * protNFe element: a versao attribute, the infProt content and an optional Signature.
 */
using System;
using System.IO.Compression;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    public class protNFe
    {
        [XmlAttribute]
        public string versao { get; set; }
        public infProt infProt { get; set; }
        public Signature Signature { get; set; }
    }
}
