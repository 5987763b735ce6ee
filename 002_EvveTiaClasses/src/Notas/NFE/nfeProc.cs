/*
 * Builds the nfeProc XML by pairing an NFe with a protocol entry under a versao attribute.
 * XmlNFeProcessada fills a new instance, passes it to FuncoesNFe.Serializar, and then adds
 * namespace declarations to the returned document.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    [Serializable]
    [XmlRoot(ElementName = "nfeProc", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class nfeProc
    {
        [XmlAttribute]
        public string versao { get; set; }
        public NFe NFe { get; set; }
        public protNFe protNFe { get; set; }

        /// <summary>
        /// Monta o XML da NFe Processada
        /// </summary>
        /// <param name="retConsReciLote"></param>
        /// <param name="nfe"></param>
        /// <param name="versaoNFe"></param>
        /// <returns></returns>
        public static XmlDocument XmlNFeProcessada(retConsReciNFe retConsReciLote, NFe nfe, string versaoNFe)
        {
            nfeProc NFeP = new nfeProc();

            NFeP.versao = versaoNFe;
            NFeP.NFe = nfe;
            // Only the first protNFe entry of the receipt reply is used.
            NFeP.protNFe = retConsReciLote.protNFe[0];

            XmlDocument xml = FuncoesNFe.Serializar(NFeP, null);
            // After serialization, puts a default namespace declaration on the nested NFe element
            // and declares the ds and xsi prefixes on the root.
            xml.DocumentElement["NFe"].SetAttribute("xmlns", "http://www.portalfiscal.inf.br/nfe");
            xml.DocumentElement.SetAttribute("xmlns:ds", "http://www.w3.org/2000/09/xmldsig#");
            xml.DocumentElement.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");

            return xml;
        }
    }
}
