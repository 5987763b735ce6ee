// Stands in for NFeLib's SEFAZ clients: each service builds its request XML, posts it as a SOAP 1.2
// message with the store's certificate to the address in ConfigWsUrls and keeps the answer.
using System;
using System.IO;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento;
using NFeLib.NFE.Utils;

namespace NFeLib.NFE.Utils
{
    /// <summary>The SEFAZ services.</summary>
    public enum TipoServico
    {
        NFeAutorizacao, NFeRetAutorizacao, NFeConsultaProtocolo, NFeInutilizacao, NFeRecepcaoEvento, RecepcaoEvento,
        NFeStatusServico, DistribuicaoDFe, NFeDownloadNFe
    }

    /// <summary>
    /// Address and identity of one SEFAZ service. The address is read from the appSettings key
    /// "NFe.{UF}.{ambiente}.{modelo}.{servico}" (no address is built in).
    /// </summary>
    public class ConfigWsUrls
    {
        public string Versao { get; set; }
        public string UF { get; set; }
        public string Ambiente { get; set; }
        public string Modelo { get; set; }
        public TipoServico Servico { get; set; }
        public string Url { get; set; }

        public static ConfigWsUrls ConfigServico(string versao, string uf, string ambiente, string modelo, TipoServico servico)
        {
            return new ConfigWsUrls
            {
                Versao = versao, UF = uf, Ambiente = ambiente, Modelo = modelo, Servico = servico,
                Url = System.Configuration.ConfigurationManager.AppSettings[$"NFe.{uf}.{ambiente}.{modelo}.{servico}"]
            };
        }
    }

    /// <summary>XML (de)serialisation helpers.</summary>
    public static class Utils
    {
        public static T Deserializar<T>(string xml)
        {
            using (var leitor = new StringReader(xml))
                return (T)new XmlSerializer(typeof(T)).Deserialize(leitor);
        }

        public static XmlDocument Serializar<T>(T obj)
        {
            var doc = new XmlDocument();
            using (var escritor = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(escritor, obj);
                doc.LoadXml(escritor.ToString());
            }
            return doc;
        }
    }
}

namespace NFeLib.NFE.WebServices
{
    /// <summary>Posts an XML message as SOAP 1.2 to a SEFAZ address with the client certificate.</summary>
    public abstract class ServicoSefaz
    {
        public X509Certificate2 CertificadoDigital { get; set; }
        public ConfigWsUrls ConfigServico { get; set; }
        public int Timeout { get; set; } = 30000;
        public XmlDocument XmlEnvio { get; protected set; }
        public XmlDocument XmlRetornoSefaz { get; protected set; }

        protected abstract XmlDocument MontarEnvio();

        public virtual void EnviarSefaz()
        {
            XmlEnvio = MontarEnvio();
            XmlRetornoSefaz = Postar(ConfigServico, CertificadoDigital, Timeout, XmlEnvio);
        }

        internal static XmlDocument Postar(ConfigWsUrls config, X509Certificate2 certificado, int timeout, XmlDocument conteudo)
        {
            if (string.IsNullOrEmpty(config?.Url)) throw new InvalidOperationException("Endereço do serviço " + config?.Servico + " não configurado.");
            var envelope = "<soap12:Envelope xmlns:soap12=\"http://www.w3.org/2003/05/soap-envelope\"><soap12:Body>" +
                "<nfeDadosMsg xmlns=\"http://www.portalfiscal.inf.br/nfe/wsdl/" + config.Servico + "4\">" + conteudo.DocumentElement.OuterXml +
                "</nfeDadosMsg></soap12:Body></soap12:Envelope>";
            var req = (HttpWebRequest)WebRequest.Create(config.Url);
            req.Method = "POST";
            req.ContentType = "application/soap+xml; charset=utf-8";
            req.Timeout = timeout;
            if (certificado != null) req.ClientCertificates.Add(certificado);
            var corpo = Encoding.UTF8.GetBytes(envelope);
            using (var s = req.GetRequestStream()) s.Write(corpo, 0, corpo.Length);
            var resposta = new XmlDocument();
            using (var r = req.GetResponse()) resposta.Load(r.GetResponseStream());
            // The answer is the first element inside the SOAP body's result element.
            var retorno = new XmlDocument();
            var corpoResposta = resposta.GetElementsByTagName("Body", "http://www.w3.org/2003/05/soap-envelope");
            var no = corpoResposta.Count > 0 ? corpoResposta[0].FirstChild?.FirstChild : resposta.DocumentElement;
            retorno.LoadXml(no?.OuterXml ?? resposta.OuterXml);
            return retorno;
        }
    }

    public class NFeAutorizacao : ServicoSefaz
    {
        public XmlDocument XmlDocAssinado { get; set; }
        protected override XmlDocument MontarEnvio() => XmlDocAssinado;
    }

    public class NFeRetAutorizacao : ServicoSefaz
    {
        private readonly string recibo;
        public NFeRetAutorizacao(string numRecibo) { recibo = numRecibo; }
        public NFeLib.NFE.BaseNF.Servicos.Autorizacao.retConsReciNFe RetornoSefaz =>
            XmlRetornoSefaz == null ? null : Utils.Utils.Deserializar<NFeLib.NFE.BaseNF.Servicos.Autorizacao.retConsReciNFe>(XmlRetornoSefaz.OuterXml);
        protected override XmlDocument MontarEnvio()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<consReciNFe versao=\"4.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\"><tpAmb>" + ConfigServico?.Ambiente +
                "</tpAmb><nRec>" + recibo + "</nRec></consReciNFe>");
            return doc;
        }
    }

    public class NFeConsultaProtocolo : ServicoSefaz
    {
        private readonly string chave;
        public NFeConsultaProtocolo(string chaveNFe) { chave = chaveNFe; }
        protected override XmlDocument MontarEnvio()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<consSitNFe versao=\"4.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\"><tpAmb>" + ConfigServico?.Ambiente +
                "</tpAmb><xServ>CONSULTAR</xServ><chNFe>" + chave + "</chNFe></consSitNFe>");
            return doc;
        }
    }

    public class NFeRecepcaoEvento : ServicoSefaz
    {
        private readonly XmlDocument lote;
        public NFeRecepcaoEvento(XmlDocument xmlLoteEnvio, bool assinado) { lote = xmlLoteEnvio; }
        public retEnvEvento RetornoSefaz => XmlRetornoSefaz == null ? null : Utils.Utils.Deserializar<retEnvEvento>(XmlRetornoSefaz.OuterXml);
        protected override XmlDocument MontarEnvio() => lote;
    }

    public class NFeInutilizacao : ServicoSefaz
    {
        private readonly XmlDocument pedido;
        public NFeInutilizacao(XmlDocument xmlInutilizacao) { pedido = xmlInutilizacao; }
        protected override XmlDocument MontarEnvio() => pedido;
    }

    /// <summary>The services a caller reaches through one object.</summary>
    public interface IWebService
    {
        int Timeout { get; set; }
        retEnvEvento RecepcaoEvento(XmlDocument loteEvento);
    }

    public class WebRequestWS : IWebService
    {
        private readonly ConfigWsUrls config;
        private readonly X509Certificate2 certificado;
        private readonly string metodo;

        public WebRequestWS(ConfigWsUrls configWsUrls, X509Certificate2 certificado, string metodo)
        {
            config = configWsUrls;
            this.certificado = certificado;
            this.metodo = metodo;
        }

        public int Timeout { get; set; } = 30000;

        public retEnvEvento RecepcaoEvento(XmlDocument loteEvento)
        {
            var retorno = ServicoSefaz.Postar(config, certificado, Timeout, loteEvento);
            return Utils.Utils.Deserializar<retEnvEvento>(retorno.OuterXml);
        }
    }
}

namespace NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento
{
    /// <summary>Answer to an event batch (retEnvEvento).</summary>
    [Serializable]
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe")]
    public partial class retEnvEvento
    {
        public int cStat { get; set; }
        public string xMotivo { get; set; }
        [XmlElement("retEvento")]
        public System.Collections.Generic.List<retEvento> retEvento { get; set; } = new System.Collections.Generic.List<retEvento>();
    }

    [Serializable]
    public partial class retEvento
    {
        public infEventoRet infEvento { get; set; }
    }

    [Serializable]
    public partial class infEventoRet
    {
        public int cStat { get; set; }
        public string xMotivo { get; set; }
        public string chNFe { get; set; }
        public string nProt { get; set; }
        public string dhRegEvento { get; set; }
    }
}

namespace NFeLib.NFE.BaseNF.Servicos.Autorizacao
{
    /// <summary>Answer to a batch receipt query (retConsReciNFe).</summary>
    [Serializable]
    [XmlRoot(Namespace = "http://www.portalfiscal.inf.br/nfe")]
    public partial class retConsReciNFe
    {
        [XmlAttribute] public string versao { get; set; }
        public string tpAmb { get; set; }
        public string nRec { get; set; }
        public int cStat { get; set; }
        public string xMotivo { get; set; }
    }
}
