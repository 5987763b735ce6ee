/*
 * Queries the national distribution service for NF-e documents addressed to the company's CNPJ and
 * collects them as resNFe entries in ListaNFeDest. The constructor builds the request XML once,
 * starting at the last NSU. Importar then calls the service repeatedly. After each reply,
 * TratarRetornoWebService records the status. On status "138", ExtrairListaNFeDestinada writes the
 * reply's ultNSU back into that same XML, so the next call asks for the following batch. The loop
 * ends on any other status or on a null reply, which also fills GetErros.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using System.Xml;
using EvveTia.Classes.Config;
using EvveTia.Classes.Notas.NFE.FuncoesDiversas;
using Max.Desktop.Dados;

using DalviZa.Util;
using NFeLib.NFE;
using NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe;
using NFeLib.NFE.Utils;
using NFeLib.NFE.WebServices;
using distDFeInt = NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe.distDFeInt;
using distNSU = NFeLib.NFE.BaseNF.Servicos.DistribuicaoDFe.distNSU;
using Parametrizacao = Max.Desktop.Dados.Parametrizacao;
namespace Max.Desktop.Processos
{
    public class ImportarNFeDestinadas
    {

        private Parametrizacao _parametrizacao;
        /// <summary>
        /// Static, so every instance shares one certificate, and each new instance replaces it for
        /// all of them.
        /// </summary>
        private static X509Certificate2 _certificadoDigital;

        public string GetErros { get; private set; }
        /// <summary>
        /// The constructor argument is overwritten in ConfigurarDadosIniciais by the
        /// parametrization's NSU, padded to 15 digits.
        /// </summary>
        public string GetUltimoNsuRetornado { get; private set; } = "0";

        public List<resNFe> ListaNFeDest { get; private set; }

        private distDFeInt _consDest = new distDFeInt();
        private NFeConfig _configNFe = new NFeConfig();
        /// <summary>
        /// Starts at "138" so the loop in Importar runs at least once. Once a run has ended it
        /// holds another value, so a second Importar call on the same instance sends nothing.
        /// </summary>
        private string _statusRetWs = "138";
        private string _maxNSU = "0";
        /// <summary>
        /// The request document is serialized once and reused for every call; only its ultNSU node
        /// is changed between calls.
        /// </summary>
        private XmlDocument _xmlNodeConsNFeDest;
        private XmlNamespaceManager _xmanager;
        private retDistDFeInt _retNFeDist = null;
        private IWebService _webService;

        /// <summary>
        /// ConfigurarDadosIniciais needs _parametrizacao, so it must be assigned before that call.
        /// </summary>
        public ImportarNFeDestinadas(Parametrizacao parametrizacao, X509Certificate2 certificadoDigital, string ultimoNSURetSefaz)
        {
            _parametrizacao = parametrizacao;
            _certificadoDigital = certificadoDigital;
            GetUltimoNsuRetornado = ultimoNSURetSefaz;
            ConfigurarDadosIniciais();
            ListaNFeDest = new List<resNFe>();
            GetErros = string.Empty;
        }

        public void Importar()
        {
            // Fifteen nines, the widest value a 15-digit NSU can hold, until a reply supplies its
            // own maxNSU.
            _maxNSU = "9".PadLeft(15, '9');
            var urlService = ConfigWsUrls.ConfigServico(_configNFe.TipoEmissao, "AN", _configNFe.TipoAmbiente,
                    "55", TipoServico.DistribuicaoDFe);

            _webService = new WebRequestWS(urlService, _certificadoDigital)
            {
                Timeout = _configNFe.TimeoutWS
            };


            while (_statusRetWs == "138")
            {
                // Lets the Windows Forms message loop run between blocking web calls, so the UI
                // keeps repainting during a long import.
                Application.DoEvents();
                _retNFeDist = _webService.NFeDistribuicaoDFe(_xmlNodeConsNFeDest);
                TratarRetornoWebService();
            }

        }

        private void ConfigurarDadosIniciais()
        {
            GetUltimoNsuRetornado = _parametrizacao.UltimoNsuRetSefaz.PadLeft(15, '0');
            _consDest = new distDFeInt
            {
                versao = "1.00",
                tpAmb = "1",
                cUFAutor = ((int)(Estado)Enum.Parse(typeof(Estado), _parametrizacao.UF)).ToString(),
                CNPJ = _parametrizacao.CnpjEmpresa,
                distNSU = new distNSU
                {
                    ultNSU = GetUltimoNsuRetornado
                }
            };

            _configNFe = new NFeConfig
            {
                TipoAmbiente = _parametrizacao.TipoAmbiente,
                TimeoutWS = 60000,
                TipoEmissao = "1"
            };

            _xmlNodeConsNFeDest = _consDest.Serializar();

            _xmanager = new XmlNamespaceManager(_xmlNodeConsNFeDest.NameTable);
            // The "n" prefix lets ExtrairListaNFeDestinada find ultNSU with XPath in the
            // serialized request.
            _xmanager.AddNamespace("n","http://www.portalfiscal.inf.br/nfe");
        }

        private void TratarRetornoWebService()
        {


            // A null reply sets a status other than "138", which ends the loop in Importar. The
            // transport's error text is copied into GetErros.
            if (_retNFeDist == null)
            {
                _statusRetWs = "0";
                GetErros = "Erro de Comunicação com o Webservice do Sefaz Nacional!!! Descrição: "+_webService.GetErros;
                return;
            }
            _statusRetWs = _retNFeDist.cStat;
            // maxNSU is taken from the reply unless the status is "656"; in that case the previous
            // value is kept.
            if (_statusRetWs != "656")
            {
                _maxNSU = _retNFeDist.maxNSU;
            }
            if (_retNFeDist.cStat == "138")
            {
                ExtrairListaNFeDestinada();
            }
        }
        private void ExtrairListaNFeDestinada()
        {
            // Advances the cursor. For example, ultNSU "1234" is written into the request as
            // "000000000001234", so the next call continues after it.
            GetUltimoNsuRetornado = _retNFeDist.ultNSU;
            _xmlNodeConsNFeDest.SelectSingleNode("n:distDFeInt/n:distNSU/n:ultNSU", _xmanager).InnerText = GetUltimoNsuRetornado.PadLeft(15, '0');
            foreach (var docZip in _retNFeDist.loteDistDFeInt.docZip)
            {
                XmlDocument xmlDocOut = new XmlDocument();
                try
                {
                    // Each docZip holds gzip-compressed XML. A document that fails to decompress
                    // or parse is logged and skipped, and the rest of the batch is still read.
                    xmlDocOut.LoadXml(docZip.Value.DecompressGZip());
                }
                catch (Exception)
                {
                    LogErros.GravarLogErros("0", "Erro Decodificação DecompressGZip NSU " + _maxNSU);
                    continue;
                }
                
                // The root element's attributes are stripped before its XML is used below.
                xmlDocOut.DocumentElement.RemoveAllAttributes();
                if (docZip.schema.Contains("resNFe"))
                {
                    var resDoc = xmlDocOut.OuterXml.DeserializeXml<resNFe>();
                    resDoc.NSU = docZip.NSU;
                    // Formatting as dd/MM/yyyy and parsing back keeps only the day, with the time
                    // set to midnight.
                    resDoc.dEmi = resDoc.dhRecbto.ToString("dd/MM/yyyy").ToDateTime();
                    ListaNFeDest.Add(resDoc);
                }
                else if (docZip.schema.Contains("procNFe"))
                {
                    var nsmg = new XmlNamespaceManager(xmlDocOut.NameTable);
                    nsmg.AddNamespace("n", "http://www.portalfiscal.inf.br/nfe");
                    // Built field by field from the full processed note. CNPJ and IE may be
                    // missing; every other path must exist, or InnerText on a null node throws.
                    var resDoc = new resNFe()
                    {
                        chNFe = xmlDocOut.SelectSingleNode("n:nfeProc/n:protNFe/n:infProt/n:chNFe", nsmg).InnerText,
                        CNPJ = xmlDocOut.SelectSingleNode("n:nfeProc/n:NFe/n:infNFe/n:emit/n:CNPJ", nsmg)?.InnerText,
                        cSitNFe = "1",
                        dEmi =
                            xmlDocOut.SelectSingleNode("n:nfeProc/n:protNFe/n:infProt/n:dhRecbto", nsmg).InnerText
                                .ToDateTime().ToString("dd/MM/yyyy").ToDateTime(),
                        dhRecbto = xmlDocOut.SelectSingleNode("n:nfeProc/n:protNFe/n:infProt/n:dhRecbto", nsmg).InnerText
                            .ToDateTime(),
                        digVal = xmlDocOut.SelectSingleNode("n:nfeProc/n:protNFe/n:infProt/n:digVal", nsmg).InnerText,
                        IE = xmlDocOut.SelectSingleNode("n:nfeProc/n:NFe/n:infNFe/n:emit/n:IE", nsmg)?.InnerText ?? string.Empty,
                        NSU = docZip.NSU,
                        tpNF = xmlDocOut.SelectSingleNode("n:nfeProc/n:NFe/n:infNFe/n:ide/n:tpNF", nsmg).InnerText,
                        vNF =
                            xmlDocOut.SelectSingleNode("n:nfeProc/n:NFe/n:infNFe/n:total/n:ICMSTot/n:vNF", nsmg).InnerText
                                .Replace(".", ",").ToDecimal(),
                        xNome = xmlDocOut.SelectSingleNode("n:nfeProc/n:NFe/n:infNFe/n:emit/n:xNome", nsmg).InnerText,
                        XmlProc = xmlDocOut,
                    };

                    // Only notes taken from procNFe are checked for duplicates. The check spans
                    // the whole list, so a key already added from a resNFe summary blocks the full
                    // note.
                    if (ListaNFeDest.FindIndex(l => l.chNFe == resDoc.chNFe) == -1)
                    {
                        ListaNFeDest.Add(resDoc);
                    }
                }
            }
        }
    }
}
