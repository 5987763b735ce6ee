/*
 * Registers the "Ciencia da Operacao" event for one NF-e key. EventoNFe builds the event from
 * ParamDowXmlNFe and the sequence number, and Registrar serializes it and signs the infEvento
 * element with the certificate. Registrar then sends the signed XML through NFeRecepcaoEvento to
 * the event-reception URL resolved for "AN". The service's reply and any error text are exposed
 * through RetornoSefaz and GetErros after Registrar returns.
 */
using System;
using System.Xml;
using System.Windows.Forms;
using EvveTia.Classes.Notas.NFE.FuncoesDiversas;
using NFeLib.NFE.BaseNF;
using NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento;
using NFeLib.NFE.Processos;
using NFeLib.NFE.Utils;
using NFeLib.NFE.WebServices;
using TipoEvento = NFeLib.NFE.Utils.TipoEvento;

namespace Max.Desktop.Processos
{
    public class RegistrarEventoNFe
    {
        private ParamDowXmlNFe _paramDowXmlNFe;
        private readonly string _seqEvento;
        
        public RegistrarEventoNFe(ParamDowXmlNFe paramDowXmlNFe, string seqEvento)
        {
            _seqEvento = seqEvento;
            _paramDowXmlNFe = paramDowXmlNFe;
        }

        public string GetErros { get; private set; }
        public retEnvEvento RetornoSefaz { get; private set; }

        /// <summary>
        /// The endpoint depends only on the environment taken from the parameters; emission type
        /// "1" and model "55" are fixed.
        /// </summary>
        public void Registrar()
        {
            var urlServ = ConfigWsUrls.ConfigServico(tpEmis: "1", estado: "AN", ambiente: _paramDowXmlNFe.TipoAmbiente, tipoNF: "55", tipoServico: TipoServico.RecepcaoEvento);
            evento evNFe = EventoNFe();
            var xmlOut = evNFe.Serializar();
            XmlElement unused;
            // The signature is computed over the serialized event, so no field may change after
            // this call.
            var xmlDocSigned = new CertificadoDigital().Assinar(xmlDoc: xmlOut, idTagAssinada: "infEvento", cert: _paramDowXmlNFe.CertificadoDigital, xMlEl: out unused);

            NFeRecepcaoEvento recepEvnt = new NFeRecepcaoEvento(xmlDocSigned, false)
            {
                CertificadoDigital = _paramDowXmlNFe.CertificadoDigital,
                ConfigServico = urlServ
            };

            // RetornoSefaz and GetErros are only filled here; before Registrar runs they are null.
            recepEvnt.EnviarSefaz();
            RetornoSefaz = recepEvnt .RetornoSefaz;
            GetErros = recepEvnt.GetErros;

        }

        private evento EventoNFe()
        {
            const string versao = "1.00";
            // Local time with its UTC offset from the zzz specifier, e.g. an offset of "-03:00".
            var dhEvento = $"{DateTime.Now:yyyy-MM-ddTHH:mm:sszzz}";

            const string descEvento = "Ciencia da Operacao";
            const TipoEvento tpEvento = TipoEvento.Ciencia;
            const string cOrgao = "91";
            string utpEvento = ((int) tpEvento).ToString();
            evento evNFe = new evento()
            {
                infEvento = new infEventoEnv()
            };
            evNFe.infEvento.nSeqEvento = _seqEvento;
            evNFe.versao = versao;
            // The Id joins "ID", the event-type number, the 44-digit key and the sequence padded
            // to two digits, e.g. sequence "1" becomes "01".
            evNFe.infEvento.Id =
                "ID" + utpEvento + _paramDowXmlNFe.ChaveNFe + evNFe.infEvento.nSeqEvento.PadLeft(2, '0');
            evNFe.infEvento.cOrgao = cOrgao;
            evNFe.infEvento.tpAmb = _paramDowXmlNFe.TipoAmbiente;
            evNFe.infEvento.CNPJ = _paramDowXmlNFe.CnpjEmpresa;
            evNFe.infEvento.chNFe = _paramDowXmlNFe.ChaveNFe;
            evNFe.infEvento.dhEvento = dhEvento;
            evNFe.infEvento.tpEvento = utpEvento;
            evNFe.infEvento.verEvento = versao;
            // Description and version go into soldarenEvento. The correction and usage-condition
            // texts are set to null, since this event carries neither.
            evNFe.infEvento.soldarenEvento.versao = versao;
            evNFe.infEvento.soldarenEvento.descEvento = descEvento;
            evNFe.infEvento.soldarenEvento.xCorrecao = null;
            evNFe.infEvento.soldarenEvento.xCondUso = null;
            return evNFe;
        }

    }
}
