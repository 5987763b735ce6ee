using System;
using System.Web.Services.Protocols;
using System.Web.Services.Description;
using EvveTia.Classes.Notas.NFE.Autorizacao;
using EvveTia.Classes.Notas.NFE.Cons;
using EvveTia.Classes.Notas.NFE.Consulta2;
using EvveTia.Classes.Notas.NFE.ConsultaCadastro2;
using EvveTia.Classes.Notas.NFE.Inutilizacao2;
using EvveTia.Classes.Notas.NFE.Validar;

namespace EvveTia.Classes.Notas.NFE{
    /// <summary>
    /// Wraps the tax web service proxies. Every call builds a fresh proxy, fills the SOAP header
    /// with the state code and a message version, attaches the client certificate, forces SOAP 1.2
    /// and sends the caller's XML. ConfigNFe must be assigned before any call, because every method
    /// reads it.
    /// </summary>
    public class WebService
    {
        private const string wsVersaoAtual = "2.00";
        private System.Xml.XmlNode xmlNode;
        public NFeConfig ConfigNFe;
        private ListaUrl lstUrl = new ListaUrl();
        private CertificadoDigital certDigital = new CertificadoDigital();
        private System.Xml.XmlDocument doc = new System.Xml.XmlDocument();

        /// <summary>
        /// The URL list fixes every per-state endpoint and the state code for the headers. It
        /// replaces the default instance created in the field initializer.
        /// </summary>
        public WebService(ListaUrl ListadeUrl)
        {
            lstUrl = ListadeUrl;
        }

        #region Consulta situação NFe

        /// <summary>
        /// Servico 004 - Consulta Situacao NFe
        /// </summary>
        /// <param name="certificate">Certificado digital usado na conexão</param>
        /// <param name="chaveNFe">Chave da NFe a ser consultada</param>
        /// <returns>Retorna o objeto retConsSitNFe</returns>
        /// 
        public Cons.retConsSitNFe ConsultaSituacaoNFe(System.Security.Cryptography.X509Certificates.X509Certificate2 certificate, string chaveNFe)
        {
            Consulta2.NfeConsulta2 servicoConsultaSituacaoNFe = null;
            Consulta2.nfeCabecMsg cabecalho = new Consulta2.nfeCabecMsg();
            // xmlNode is a shared field that each call resets and overwrites. Two calls running at
            // once on the same instance can read each other's reply, so use one instance per
            // thread.
            xmlNode = null;
            Cons.retConsSitNFe retorno = null;

            // O objeto cabeçalho da consulta deverá ser carregado com o código da UF, data e versão da mensagem
            

            // Montando mensagem para consulta
            Cons.consSitNFe cons = new Cons.consSitNFe();
            // The body version must match the header's versaoDados set below, so both read the
            // same setting.
            cons.versao = ConfigNFe.NFeVersaoConsSit;
            cons.tpAmb = ConfigNFe.TipoAmbiente;
            cons.xServ = "CONSULTAR";
            cons.chNFe = chaveNFe;
            // Serialized before the try, so a serialization error is not caught by the handler
            // below and reaches the caller.
            System.Xml.XmlDocument doc_cons = FuncoesNFe.Serializar(cons,null);

            // Consumir WS de Consulta de Situacao da NFe
            try
            {
                // cUF comes from the URL list, so the state code always matches the endpoints
                // chosen in that list.
                cabecalho.cUF = lstUrl.CodigoUF;
                // The consultation uses its own version setting, NFeVersaoConsSit, not NFeVersao.
                // Header and body must carry the same value, or the service may reject the
                // message.
                cabecalho.versaoDados = ConfigNFe.NFeVersaoConsSit;
                servicoConsultaSituacaoNFe = new Consulta2.NfeConsulta2(lstUrl.UrlNfeConsultaProtocolo);
                servicoConsultaSituacaoNFe.nfeCabecMsgValue = cabecalho;
                // TimeoutWS is in milliseconds, as the SOAP proxy's Timeout property requires. For
                // example, 30000 waits 30 seconds before giving up.
                servicoConsultaSituacaoNFe.Timeout = ConfigNFe.TimeoutWS;
                // The certificate authenticates the TLS connection. Signing the XML is done
                // elsewhere, before the document arrives here.
                servicoConsultaSituacaoNFe.ClientCertificates.Add(certificate);
                // Without this the proxy would use SOAP 1.1, which these services do not accept.
                servicoConsultaSituacaoNFe.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
                xmlNode = servicoConsultaSituacaoNFe.nfeConsultaNF2(doc_cons);
            
                // A null node means no reply body. It leaves retorno null, just like a failure.
                if (xmlNode != null)
                {
                    retorno = EvveTia.Classes.Notas.NFE.FuncoesNFe.DeserializarNFe<Cons.retConsSitNFe>(xmlNode.OuterXml);
                }
            }
            catch (Exception)
            {
                // Any failure returns null: building the proxy, the network call, or deserializing
                // the reply. Callers cannot tell an error from an empty reply, which also leaves
                // retorno null.
                return null;
            }

            return retorno;

        }

        #endregion

        #region Recepcao Evento

        /// <summary>
        /// Servico 020 - Recepcao de Evento
        /// </summary>
        /// <param name="doc">XML do evento a ser enviado</param>
        /// <param name="certificate">Certificado digital usado na conexão</param>
        /// <returns>Retorna o objeto retEnvEvento</returns>
        /// 
        public Retrorno.retEnvEvento RecepcaoEvento(System.Xml.XmlDocument doc, System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            RecepEventos.RecepcaoEvento servicoRecepcaoEvento = null;
            RecepEventos.nfeCabecMsg cabecalho = new RecepEventos.nfeCabecMsg();
            xmlNode = null;
            Retrorno.retEnvEvento retorno = null;

            // O objeto cabeçalho da consulta deverá ser carregado com o código da UF, data e versão da mensagem
            // Consumir WS 
            try
            {
                cabecalho.cUF = lstUrl.CodigoUF;
                // Events use NFeVersaoEvento, which can differ from the invoice version.
                cabecalho.versaoDados = ConfigNFe.NFeVersaoEvento;
                servicoRecepcaoEvento = new RecepEventos.RecepcaoEvento(lstUrl.UrlNfeRecepcaoEvento);
                servicoRecepcaoEvento.nfeCabecMsgValue = cabecalho;
                servicoRecepcaoEvento.Timeout = ConfigNFe.TimeoutWS;
                servicoRecepcaoEvento.ClientCertificates.Add(certificate);
                servicoRecepcaoEvento.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
                xmlNode = servicoRecepcaoEvento.nfeRecepcaoEvento(doc);
                if (xmlNode != null)
                {
                    retorno = EvveTia.Classes.Notas.NFE.FuncoesNFe.DeserializarNFe<Retrorno.retEnvEvento>(xmlNode.OuterXml);
                }
            }
            catch (Exception)
            {
                return null;
            }

            return retorno;
        }
        #endregion

        #region Servico Status

        /// <summary>
        /// Returns the raw reply node, or null on any failure. The caller parses it.
        /// </summary>
        public System.Xml.XmlNode ConsultaStatusWs(System.Xml.XmlDocument doc, System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            StatusServico2.NfeStatusServico2 statusWS = null;
            StatusServico2.nfeCabecMsg cabecalho = new StatusServico2.nfeCabecMsg();

            // O objeto cabeçalho da consulta deverá ser carregado com o código da UF, data e versão da mensagem
            xmlNode = null;

            try
            {
                /** Geralmente a versão do cabeçalho do serviço é igual a versão da NFe, se no
                *  manual do serviço que está sendo desenvolvido a versão dele for diferente
                *  então voce pode setar um valor alternativo ao atributo NFeVersao e aplicar
                *  o valor desejado. Todos os manuais de WebService disponibilizados estão
                *  na versão 2.00, portanto esta observação é apenas para caso algum webservice seja
                *  publicado pela receita na versão 3.00 por exemplo.
                */
                cabecalho.cUF = lstUrl.CodigoUF;
                // The header version must match the version attribute inside the sent XML. The
                // service checks the payload against that version's schema.
                cabecalho.versaoDados = ConfigNFe.NFeVersao; // versao do arquivo XML (versao da NFe)
                statusWS = new StatusServico2.NfeStatusServico2(lstUrl.UrlNfeStatusServico);
                statusWS.nfeCabecMsgValue = cabecalho;
                statusWS.Timeout = ConfigNFe.TimeoutWS;
                statusWS.ClientCertificates.Add(certificate);
                statusWS.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
                xmlNode = statusWS.nfeStatusServicoNF2(doc);
            }
            catch (Exception)
            {
                return null;
            }

            return xmlNode;

        }

        #endregion

        #region Servico Invalidar NFe

        /// <summary>
        /// Voids a range of numbers. The XML must already be signed. Returns the raw reply node, or
        /// null on any failure.
        /// </summary>
        public System.Xml.XmlNode InutilizacaoNFe(System.Xml.XmlDocument doc, System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            Inutilizacao2.NfeInutilizacao2 servicoInutilizacaoNFe = null;
            Inutilizacao2.nfeCabecMsg cabecalho = new Inutilizacao2.nfeCabecMsg();
            xmlNode = null;

            try
            {
                cabecalho.cUF = lstUrl.CodigoUF;
                cabecalho.versaoDados = ConfigNFe.NFeVersao;
                servicoInutilizacaoNFe = new Inutilizacao2.NfeInutilizacao2(lstUrl.UrlNfeInutilizacao);
                servicoInutilizacaoNFe.nfeCabecMsgValue = cabecalho;
                servicoInutilizacaoNFe.Timeout = ConfigNFe.TimeoutWS;
                servicoInutilizacaoNFe.ClientCertificates.Add(certificate);
                servicoInutilizacaoNFe.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
                xmlNode = servicoInutilizacaoNFe.nfeInutilizacaoNF2(doc);

            }
            catch (Exception)
            {
                return null;
            }

            return xmlNode;
        }

        #endregion

        #region Servico Autorizacao

        /// <summary>
        /// Envia um lote de NFe para autorização.
        /// </summary>
        /// <param name="doc">XML do lote de NFe</param>
        /// <param name="certificate">Certificado digital usado na conexão</param>
        /// <returns>Retorna o objeto retEnviNFe</returns>
        public Retorno.retEnviNFe NFeAutorizacao(System.Xml.XmlDocument doc,System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            xmlNode = null;
            Retorno.retEnviNFe retorno = null;

            try
            {

                /** Geralmente a versão do cabeçalho do serviço é igual a versão da NFe, se no 
                     *  manual do serviço que está sendo desenvolvido a versão dele for diferente
                    *  então voce pode setar um valor alternativo ao atributo NFeVersao e aplicar
                    *  o valor desejado. Todos os manuais de WebService disponibilizados estão
                    *  na versão 2.00, portanto esta observação é apenas para caso algum webservice seja
                    *  publicado pela receita na versão 3.00 por exemplo.
                    */
                Autorizacao.NfeAutorizacao servicoAutorizacao = null;
                Autorizacao.nfeCabecMsg cabecalho = new Autorizacao.nfeCabecMsg();
                cabecalho.cUF = lstUrl.CodigoUF;
                cabecalho.versaoDados = ConfigNFe.NFeVersao;
                servicoAutorizacao = new Autorizacao.NfeAutorizacao(lstUrl.UrlNfeAutorizacao);
                servicoAutorizacao.nfeCabecMsgValue = cabecalho;
                servicoAutorizacao.Timeout = ConfigNFe.TimeoutWS;
                servicoAutorizacao.ClientCertificates.Add(certificate);
                servicoAutorizacao.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
                xmlNode = servicoAutorizacao.nfeAutorizacaoLote(doc);
                if (xmlNode != null)
                {
                    retorno = EvveTia.Classes.Notas.NFE.FuncoesNFe.DeserializarNFe<Retorno.retEnviNFe>(xmlNode.OuterXml);
                }
            }
            catch (Exception)
            {
                return null;
            }

            return retorno;
        }

        /// <summary>
        /// Retorno da autorizacao das notas fiscais.
        /// </summary>
        /// <param name="doc">XML da consulta do recibo do lote</param>
        /// <param name="certificate">Certificado digital usado na conexão</param>
        /// <returns>Retorna o objeto retConsReciNFe</returns>
        public Retorno.retConsReciNFe NFeRetAutorizacaoLote(System.Xml.XmlDocument doc, System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            RetAutorizacao.NfeRetAutorizacao servicoRetAutorizacao = null;
            RetAutorizacao.nfeCabecMsg cabecalho = new RetAutorizacao.nfeCabecMsg();
            xmlNode = null;
            Retorno.retConsReciNFe retorno = null;

            // *** Obtem xml node
            try
            {
                cabecalho.cUF = lstUrl.CodigoUF;
                cabecalho.versaoDados = ConfigNFe.NFeVersao;
                servicoRetAutorizacao = new RetAutorizacao.NfeRetAutorizacao(lstUrl.UrlNfeRetAutorizacao);
                servicoRetAutorizacao.nfeCabecMsgValue = cabecalho;
                servicoRetAutorizacao.Timeout = ConfigNFe.TimeoutWS;
                servicoRetAutorizacao.ClientCertificates.Add(certificate);
                servicoRetAutorizacao.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
                xmlNode = servicoRetAutorizacao.nfeRetAutorizacaoLote(doc);
                if (xmlNode != null)
                {
                    retorno = EvveTia.Classes.Notas.NFE.FuncoesNFe.DeserializarNFe<Retorno.retConsReciNFe>(xmlNode.OuterXml);
                }
            }
            catch (Exception)
            {
                return null;
            }

            return retorno;
        }

        /// <summary>
        /// Returns the raw reply node. The XML request must already be built and signed.
        /// </summary>
        public System.Xml.XmlNode DownloadXmlNFe(System.Xml.XmlDocument doc, System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            EvveTia.Classes.Notas.NFE.NfeDownloadNF.NfeDownloadNF servicoDownloadXmlNFe = null;
            EvveTia.Classes.Notas.NFE.NfeDownloadNF.nfeCabecMsg cabecalho = new EvveTia.Classes.Notas.NFE.NfeDownloadNF.nfeCabecMsg();
            xmlNode = null;

            // This method has no try/catch, unlike most others. A timeout, a certificate or TLS
            // failure, or a SOAP fault is thrown to the caller instead of turning into null.
            cabecalho.cUF = lstUrl.CodigoUF;
            // Download uses its own version setting, NFeVersaoDownload.
            cabecalho.versaoDados = ConfigNFe.NFeVersaoDownload;
            servicoDownloadXmlNFe = new EvveTia.Classes.Notas.NFE.NfeDownloadNF.NfeDownloadNF(lstUrl.UrlDownloadNFe);
            servicoDownloadXmlNFe.nfeCabecMsgValue = cabecalho;
            servicoDownloadXmlNFe.Timeout = ConfigNFe.TimeoutWS;
            servicoDownloadXmlNFe.ClientCertificates.Add(certificate);
            servicoDownloadXmlNFe.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
            xmlNode = servicoDownloadXmlNFe.nfeDownloadNF(doc);
            
            return xmlNode;
        }
        #endregion


        #region Servico Consultar NFE destinada
        /// <summary>
        /// Takes an XmlNode rather than an XmlDocument to match the proxy's signature.
        /// </summary>
        public EvveTia.Classes.Notas.NFEConsDest.retConsNFeDest NFeConsultaDest(System.Xml.XmlNode doc, System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            EvveTia.Classes.Notas.NFEConsDest.NFeConsultaDest servicoConsultaDest = null;
            EvveTia.Classes.Notas.NFEConsDest.nfeCabecMsg cabecalho = new EvveTia.Classes.Notas.NFEConsDest.nfeCabecMsg();
            xmlNode = null;
            EvveTia.Classes.Notas.NFEConsDest.retConsNFeDest retorno = null;
            try
            {
                cabecalho.cUF = lstUrl.CodigoUF;
                // Recipient queries use NFeVersaoConsDest for the header version.
                cabecalho.versaoDados = ConfigNFe.NFeVersaoConsDest;
                // This endpoint is fixed in code, so the same national address is used whatever
                // state lstUrl is set up for. Only the header's cUF comes from lstUrl.
                servicoConsultaDest = new EvveTia.Classes.Notas.NFEConsDest.NFeConsultaDest("https://www.nfe.fazenda.gov.br/NFeConsultaDest/NFeConsultaDest.asmx");
                servicoConsultaDest.nfeCabecMsgValue = cabecalho;
                servicoConsultaDest.Timeout = ConfigNFe.TimeoutWS;
                servicoConsultaDest.ClientCertificates.Add(certificate);
                servicoConsultaDest.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
                xmlNode = servicoConsultaDest.nfeConsultaNFDest(doc);
                if (xmlNode != null)
                {
                    retorno = EvveTia.Classes.Notas.NFE.FuncoesNFe.DeserializarNFe<EvveTia.Classes.Notas.NFEConsDest.retConsNFeDest>(xmlNode.OuterXml);
                }
            }
            catch (Exception)
            {
                return null;

            }

            return retorno;
        }
        #endregion


        #region nfe distribuicao

        /// <summary>
        /// Returns the raw reply node. The caller handles the parsing and any compressed documents
        /// it contains.
        /// </summary>
        public System.Xml.XmlNode NFeDistribuicaoDFe(System.Xml.XmlNode doc, System.Security.Cryptography.X509Certificates.X509Certificate2 certificate)
        {
            System.Xml.XmlNode retorno = null;

            // The endpoint is a fixed national address rather than one taken from lstUrl. No
            // header is set here, unlike the other services. Exceptions are not caught, so
            // failures reach the caller.
            NFeDistribuicaoDFe.NFeDistribuicaoDFe servico = new NFeDistribuicaoDFe.NFeDistribuicaoDFe("https://www1.nfe.fazenda.gov.br/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx");
            servico.Timeout = ConfigNFe.TimeoutWS;
            servico.ClientCertificates.Add(certificate);
            servico.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12;
            retorno = servico.nfeDistDFeInteresse(doc);
            return retorno;
        }
        #endregion

    }
}
