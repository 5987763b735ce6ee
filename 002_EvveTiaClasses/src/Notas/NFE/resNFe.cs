/*
 * Maps root resNFe in the NFe namespace onto the inherited resConsDest fields.
 */
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE {
    [XmlRoot(ElementName = "resNFe", Namespace = "http://www.portalfiscal.inf.br/nfe", DataType = "string")]
    public class resNFe : resConsDest {

    }
}
