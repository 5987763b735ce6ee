using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFEConsDest
{
    /// <summary>SOAP header of the NF-e web services: state code and message version.</summary>
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe/wsdl/NfeConsultaDest", IsNullable = false)]
    public class nfeCabecMsg : SoapHeader
    {
        public string cUF { get; set; }
        public string versaoDados { get; set; }
    }

    public delegate void nfeConsultaNFDestCompletedEventHandler(object sender, nfeConsultaNFDestCompletedEventArgs e);
}
