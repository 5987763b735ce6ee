/*
 * Holds the web service endpoints for one configuration, plus state code, version and emission
 * type. The constructor sets TipoEmissao to "1" and presets the download endpoint, and callers may
 * overwrite both; every other address stays null until it is set.
 */
using System;

namespace EvveTia.Classes.Notas.NFE
{
    public class ListaUrl
    {
        public String UrlNfeRecepcao { get; set; }

        public String UrlNfeRetRecepcao { get; set; }

        public String UrlNfeCancelamento { get; set; }

        public String UrlNfeInutilizacao { get; set; }

        public String UrlNfeConsultaProtocolo { get; set; }

        public String UrlNfeStatusServico { get; set; }

        public String UrlNfeRecepcaoEvento { get; set; }

        public String UrlNfeAutorizacao { get; set; }

        public String UrlNfeRetAutorizacao { get; set; }
        public string UrlDownloadNFe { get; set; }

        public string CodigoUF { get; set; }

        public string Versao { get; set; }

        public string TipoEmissao { get; set; }


        public ListaUrl()
        {
            TipoEmissao = "1";
            UrlDownloadNFe = @"https://www.nfe.fazenda.gov.br/NfeDownloadNF/NfeDownloadNF.asmx";
        }

    }
}
