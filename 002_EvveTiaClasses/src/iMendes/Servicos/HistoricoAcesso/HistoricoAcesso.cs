/*
 * Request object for the iMendes access-history service. It sends the CNPJ as its data under the
 * service name HISTORICOACESSO, routed to the EnviaRecebeDados endpoint.
 */
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.iMendes.Servicos.HistoricoAcesso
{
    public class HistoricoAcesso : ServicoImendes, IServicoImendes
    {
        public EnumTipoDeServicoIMendes enumTipoDeServicoImendes { get; set; }
        public EnumTipoDeConsultaIMendes enumTipoDeConsultaImendes { get; set; }
        public HistoricoAcesso(string cnpj)
        {
            this.enumTipoDeServicoImendes = EnumTipoDeServicoIMendes.HistoricoAcesso;
            this.enumTipoDeConsultaImendes = EnumTipoDeConsultaIMendes.ConsultaEnviaRecebeDados;
            this.nomeServico = "HISTORICOACESSO";
            this.dados = cnpj;
        }
    }
}
