// Stands in for NFeLib's SEFAZ clients: each service builds its request XML, posts it as a SOAP 1.2
// message with the store's certificate to the address in ConfigWsUrls and keeps the answer.
using System;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Serialization;
using NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe;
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
        public string TipoEmissao { get; set; }
        public string UF { get; set; }
        public string Ambiente { get; set; }
        public string Modelo { get; set; }
        public TipoServico Servico { get; set; }
        public string Url { get; set; }

        public static ConfigWsUrls ConfigServico(string tpEmis, string estado, string ambiente, string tipoNF, TipoServico tipoServico)
        {
            return new ConfigWsUrls
            {
                TipoEmissao = tpEmis, UF = estado, Ambiente = ambiente, Modelo = tipoNF, Servico = tipoServico,
                Url = System.Configuration.ConfigurationManager.AppSettings[$"NFe.{estado}.{ambiente}.{tipoNF}.{tipoServico}"]
            };
        }
    }

    /// <summary>XML (de)serialisation and docZip helpers.</summary>
    public static class Utils
    {
        public static T DeserializeXml<T>(this string xml)
        {
            using (var leitor = new StringReader(xml))
                return (T)new XmlSerializer(typeof(T)).Deserialize(leitor);
        }

        /// <summary>The object as XML, the NF-e namespace as the default one.</summary>
        public static XmlDocument Serializar(this object obj)
        {
            var ns = new XmlSerializerNamespaces();
            ns.Add("", "http://www.portalfiscal.inf.br/nfe");
            var doc = new XmlDocument();
            using (var escritor = new StringWriter())
            {
                new XmlSerializer(obj.GetType()).Serialize(escritor, obj, ns);
                doc.LoadXml(escritor.ToString());
            }
            return doc;
        }

        /// <summary>A docZip's content: base64 of a gzip of the document's UTF-8 text.</summary>
        public static string DecompressGZip(this string base64)
        {
            using (var gz = new GZipStream(new MemoryStream(Convert.FromBase64String(base64)), CompressionMode.Decompress))
            using (var leitor = new StreamReader(gz, Encoding.UTF8))
                return leitor.ReadToEnd();
        }
    }

    /// <summary>The states by their IBGE code.</summary>
    public enum Estado
    {
        RO = 11, AC = 12, AM = 13, RR = 14, PA = 15, AP = 16, TO = 17, MA = 21, PI = 22, CE = 23, RN = 24, PB = 25, PE = 26, AL = 27,
        SE = 28, BA = 29, MG = 31, ES = 32, RJ = 33, SP = 35, PR = 41, SC = 42, RS = 43, MS = 50, MT = 51, GO = 52, DF = 53
    }

    public enum TipoEvento { Ciencia = 210210 }

    /// <summary>What a download of one NF-e by its access key needs.</summary>
    public class ParamDowXmlNFe
    {
        public string ChaveNFe { get; set; }
        public string CnpjEmpresa { get; set; }
        public string CodigoUf { get; set; }
        public string TipoAmbiente { get; set; }
        public X509Certificate2 CertificadoDigital { get; set; }
    }
}

namespace NFeLib.NFE
{
    public class NFeConfig
    {
        public string TipoAmbiente { get; set; }
        public string TipoEmissao { get; set; }
        public int TimeoutWS { get; set; }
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
            // The distribution service takes nfeDadosMsg inside nfeDistDFeInteresse; the 4.00 services take it in their own namespace.
            var dist = config.Servico == TipoServico.DistribuicaoDFe;
            var envelope = "<soap12:Envelope xmlns:soap12=\"http://www.w3.org/2003/05/soap-envelope\"><soap12:Body>" +
                (dist ? "<nfeDistDFeInteresse xmlns=\"http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe\"><nfeDadosMsg>"
                    : "<nfeDadosMsg xmlns=\"http://www.portalfiscal.inf.br/nfe/wsdl/" + config.Servico + "4\">") + conteudo.DocumentElement.OuterXml +
                "</nfeDadosMsg>" + (dist ? "</nfeDistDFeInteresse>" : "") + "</soap12:Body></soap12:Envelope>";
            var req = (HttpWebRequest)WebRequest.Create(config.Url);
            req.Method = "POST";
            req.ContentType = "application/soap+xml; charset=utf-8";
            req.Timeout = timeout;
            if (certificado != null) req.ClientCertificates.Add(certificado);
            var corpo = Encoding.UTF8.GetBytes(envelope);
            using (var s = req.GetRequestStream()) s.Write(corpo, 0, corpo.Length);
            var resposta = new XmlDocument();
            using (var r = req.GetResponse()) resposta.Load(r.GetResponseStream());
            // The answer is the first element in the NF-e namespace inside the SOAP body.
            var retorno = new XmlDocument();
            var corpoResposta = resposta.GetElementsByTagName("Body", "http://www.w3.org/2003/05/soap-envelope");
            var no = corpoResposta.Count > 0 ? ((XmlElement)corpoResposta[0]).GetElementsByTagName("*", "http://www.portalfiscal.inf.br/nfe")[0] : resposta.DocumentElement;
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
            XmlRetornoSefaz == null ? null : XmlRetornoSefaz.OuterXml.DeserializeXml<NFeLib.NFE.BaseNF.Servicos.Autorizacao.retConsReciNFe>();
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

    /// <summary>Sends an event batch (envEvento); a single signed evento goes in a batch of its own.</summary>
    public class NFeRecepcaoEvento : ServicoSefaz
    {
        private readonly XmlDocument lote;
        public NFeRecepcaoEvento(XmlDocument xmlLoteEnvio, bool assinado) { lote = xmlLoteEnvio; }
        public retEnvEvento RetornoSefaz => XmlRetornoSefaz == null ? null : XmlRetornoSefaz.OuterXml.DeserializeXml<retEnvEvento>();
        public string GetErros { get; private set; } = string.Empty;

        protected override XmlDocument MontarEnvio()
        {
            if (lote.DocumentElement.LocalName != "evento") return lote;
            var envio = new XmlDocument();
            envio.LoadXml("<envEvento versao=\"1.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\"><idLote>1</idLote></envEvento>");
            envio.DocumentElement.AppendChild(envio.ImportNode(lote.DocumentElement, true));
            return envio;
        }

        public override void EnviarSefaz()
        {
            try { base.EnviarSefaz(); }
            catch (Exception ex) { GetErros = ex.Message; }
        }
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
        string GetErros { get; }
        retEnvEvento RecepcaoEvento(XmlDocument loteEvento);
        retDistDFeInt NFeDistribuicaoDFe(XmlDocument distDFeInt);
    }

    public class WebRequestWS : IWebService
    {
        private readonly ConfigWsUrls config;
        private readonly X509Certificate2 certificado;
        private readonly string metodo;

        public WebRequestWS(ConfigWsUrls configWsUrls, X509Certificate2 certificado, string metodo = null)
        {
            config = configWsUrls;
            this.certificado = certificado;
            this.metodo = metodo;
        }

        public int Timeout { get; set; } = 30000;

        /// <summary>Why the last distribution query gave no answer.</summary>
        public string GetErros { get; private set; } = string.Empty;

        public retEnvEvento RecepcaoEvento(XmlDocument loteEvento)
        {
            return ServicoSefaz.Postar(config, certificado, Timeout, loteEvento).OuterXml.DeserializeXml<retEnvEvento>();
        }

        /// <summary>One page of the documents for the interested party; null (GetErros says why) on a failure.</summary>
        public retDistDFeInt NFeDistribuicaoDFe(XmlDocument distDFeInt)
        {
            try
            {
                return ServicoSefaz.Postar(config, certificado, Timeout, distDFeInt).OuterXml.DeserializeXml<retDistDFeInt>();
            }
            catch (Exception ex)
            {
                GetErros = ex.Message;
                return null;
            }
        }
    }

    /// <summary>
    /// Downloads one NF-e by its access key through the distribution service (consChNFe): Status
    /// is the answer's cStat, XmlRetornoSefaz the nfeProc it holds.
    /// </summary>
    public class DownloadXmlNFe
    {
        private readonly ParamDowXmlNFe param;
        public DownloadXmlNFe(ParamDowXmlNFe paramDowXmlNFe) { param = paramDowXmlNFe; }

        public int Status { get; private set; }
        public string GetErros { get; private set; } = string.Empty;
        public XmlDocument XmlRetornoSefaz { get; private set; }

        public Task Download() => Task.Run(() =>
        {
            var pedido = new distDFeInt
            {
                versao = "1.01", tpAmb = param.TipoAmbiente, CNPJ = param.CnpjEmpresa,
                cUFAutor = ((int)(Estado)Enum.Parse(typeof(Estado), param.CodigoUf)).ToString(),
                consChNFe = new consChNFe { chNFe = param.ChaveNFe }
            };
            var ws = new WebRequestWS(ConfigWsUrls.ConfigServico("1", "AN", param.TipoAmbiente, "55", TipoServico.DistribuicaoDFe), param.CertificadoDigital);
            var ret = ws.NFeDistribuicaoDFe(pedido.Serializar());
            if (ret == null) { GetErros = ws.GetErros; return; }
            Status = int.Parse(ret.cStat);
            var proc = ret.loteDistDFeInt.docZip.Find(d => d.schema.Contains("procNFe"));
            if (proc == null) { GetErros = ret.cStat + " - " + ret.xMotivo; return; }
            XmlRetornoSefaz = new XmlDocument();
            XmlRetornoSefaz.LoadXml(proc.Value.DecompressGZip());
        });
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
