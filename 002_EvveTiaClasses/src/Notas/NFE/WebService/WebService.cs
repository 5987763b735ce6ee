using System;
using System.Xml;
using NFeLib.NFE.Processos;
using System.Security.Cryptography.X509Certificates;
using NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento;
using NFeLib.NFE.BaseNF.Servicos.ConsSitNFe;
using NFeLib.NFE.BaseNF.Servicos.Autorizacao;
using NFeLib.NFE.BaseNF.Servicos.Inutilizacao;
using NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe;
using NFeLib.NFE.WebServices;
using NFeLib.NFE.Utils;
using EvveTia.Classes.Notas.NFE.Utils;
using EvveTia.Classes.Notas.NFE.FuncoesDiversas;
using System.Net;
using System.Security;

namespace EvveTia.Classes.Notas.NFE.WebService
{
    using NFeLib.NFE.BaseNF.Servicos.Autorizacao;
    /// <summary>
    /// Classe que comunica com o webservice
    /// </summary>
    public class WebService
    {
        private X509Certificate2 _certificado = null;
        private ConfigWsUrls _configWsUrls = null;
        private int _timeoutWS = 0;        

        public WebService(X509Certificate2 certificado, ConfigWsUrls configWsUrls, int timeoutWS = 30000)
        {
            _certificado = certificado;
            _configWsUrls = configWsUrls;
            _timeoutWS = timeoutWS;
        }


        /// <summary>
        /// Envia a solicitação de ConsultaProtocolo para o 
        /// webservice
        /// </summary>
        /// <param name="chaveNFe">String contendo a chave da NFE para consulta do
        /// status da NFe nos webservices</param>
        public NFeConsultaProtocolo ConsultaProtocolo(string chaveNFe)
        {
            var consulta = new NFeConsultaProtocolo(chaveNFe)
            {
                CertificadoDigital = _certificado,
                ConfigServico = _configWsUrls
            };
            consulta.EnviarSefaz();
            return consulta;
        }


        /// <summary>
        /// Efetua a leitura do XML e envia a solicitação de RecepcaoEvento
        /// </summary>
        /// <param name="xmlLoteEnvio"></param>
        public NFeRecepcaoEvento RecepcaoEvento(XmlDocument xmlLoteEnvio)
        {
            var evento = new NFeRecepcaoEvento(xmlLoteEnvio, true)
            {
                CertificadoDigital = _certificado,
                ConfigServico = _configWsUrls
            };
            evento.EnviarSefaz();
            return evento;
        }


        /// <summary>
        /// Efetua a leitura do XML e envia a solicitação de Consulta status do WS
        /// </summary>
        /// <param name="doc">
        /// XmlDocument doc: XmlDocument que representa o XML da solicitação de Consulta status do WS
        /// </param>
        /// <param name="certificate">
        /// X509Certificate2 certificado: Certificado digital que será utilizado na solicitação
        /// </param>
        public XmlNode ConsultaStatusWs(XmlDocument doc, X509Certificate2 certificate)
        {
            return null;
        }


        /// <summary>
        /// Efetua a leitura do XML e envia a solicitação de NfeInutilizacao
        /// </summary>
        /// <param name="doc">
        /// XmlDocument doc: XmlDocument que representa o XML da solicitação de inutilização
        /// </param>
        public NFeInutilizacao InutilizacaoNFe(XmlDocument doc, X509Certificate2 certificate)
        {
            ProtocoloTLS();
            var inutilizacao = new NFeInutilizacao(doc)
            {
                CertificadoDigital = _certificado,
                ConfigServico = _configWsUrls,
                Timeout = _timeoutWS
            };
            inutilizacao.EnviarSefaz();
            return inutilizacao;
        }

        /// <summary>
        /// Efetua a leitura do XML e envia a solicitação de NfeAutorizacao
        /// </summary>
        /// <param name="doc">XmlDocument doc: XmlDocument que representa o XML da solicitação de autorizaçao de NFE</param>
        public NFeAutorizacao NFeAutorizacao(XmlDocument doc)
        {
            var autorizacao = new NFeAutorizacao
            {
                XmlDocAssinado = doc,
                CertificadoDigital = _certificado,
                ConfigServico = _configWsUrls,
                Timeout = _timeoutWS
            };
            autorizacao.EnviarSefaz();
            return autorizacao;
        }


        /// <summary>
        /// Prepara a solicitação de NFeRetAutorizacao e devolve o retorno
        /// </summary>
        /// <param name="numRecibo">
        /// String numRecibo: String contendo o número do recibo para consulta da NFe
        /// </param>
        public retConsReciNFe NFeRetAutorizacaoLote(string numRecibo, XmlDocument doc, X509Certificate2 certificate, string uf, string ambiente, TipoServico tipoServico)
        {
            var configWsUrls = ConfigWsUrls.ConfigServico("1", uf, ambiente, "55", tipoServico);
            var retAutorizacao = new NFeRetAutorizacao(numRecibo)
            {
                CertificadoDigital = certificate,
                ConfigServico = configWsUrls,
                Timeout = _timeoutWS
            };
            return retAutorizacao.RetornoSefaz;
        }


        /// <summary>
        /// Efetua a leitura do XML e envia a solicitação DownloadNfe
        /// </summary>
        /// <param name="doc">
        /// XmlDocument doc: XmlDocument que representa o XML da solicitação de DownloadNfe
        /// </param>
        /// <param name="certificate">
        /// X509Certificate2 certificado: Certificado digital que será utilizado na solicitação
        /// </param>
        public XmlNode DownloadXmlNFe(XmlDocument doc, X509Certificate2 certificate)
        {
            return null;
        }


        /// <summary>
        /// Efetua a leitura do XML e envia a solicitação de NfeConsultaDest
        /// </summary>
        /// <param name="doc">
        /// XmlDocument doc: XmlDocument que representa o XML da solicitação de Download de NFe
        /// </param>
        public retConsNFeDest NFeConsultaDest(XmlNode doc, X509Certificate2 certificate)
        {
            var configWsUrls = ConfigWsUrls.ConfigServico("1", "AN", "PRODUTCAO", "55", TipoServico.NFeDownloadNFe);
            XmlDocument retorno = null;
            retConsNFeDest consNFeDest = null;
            try
            { 
                var ws = new WebService(certificate, configWsUrls);
                consNFeDest = ws.NFeDistribuicaoDFe(doc, certificate);

                if (retorno != null)
                { consNFeDest = FuncoesNFe.DeserializarNFe<retConsNFeDest>(retorno.OuterXml); }
            }
            catch (Exception ex)
            {
                string msgErro = ex.Message;
                  return null; 
            }
            return consNFeDest;
        }


        /// <summary>
        /// Efetua a leitura do XML e envia a solicitação DistribuicaoDFe
        /// </summary>
        /// <param name="doc">
        /// XmlDocument doc: XmlDocument que representa o XML de controle das notas
        /// </param>
        public retConsNFeDest NFeDistribuicaoDFe(XmlNode doc, X509Certificate2 certificate)
        {
            return null;
        }

        /// <summary>
        /// Habilitar TLS do CServer
        /// </summary>
        public void ProtocoloTLS()
        {
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 | SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
        }
    }
}
