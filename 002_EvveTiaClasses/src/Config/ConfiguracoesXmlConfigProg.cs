/*
 * Plain settings holder that groups company and terminal codes, version and receipt-validity
 * numbers, web service addresses and the server host.
 */
namespace EvveTia.Classes.Config
{
    public class ConfiguracoesXmlConfigProg
    {
        public int CodEmpresa { get; set; }
        public int CodTerminal { get; set; }
        public int VersaoAtual { get; set; }
        public int MesesValidadeRecebimento { get; set; }
        public string UrlWsPbm { get; set; }
        public string UrlWsConvenio { get; set; }
        public string UrlWsSngpc { get; set; }
        public string IpOuNomeServidor { get; set; }
    }
}
