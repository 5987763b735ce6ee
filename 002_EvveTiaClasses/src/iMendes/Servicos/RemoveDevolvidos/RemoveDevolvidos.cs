/*
 * Request object for the iMendes remove-returned service, with service name REMOVEDEVOLVIDOS
 * routed to the EnviaRecebeDados endpoint. Unlike HistoricoAcesso, the constructor leaves dados
 * unset, so the caller must fill it.
 */
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.iMendes.Servicos.RemoveDevolvidos
{
    public class RemoveDevolvidos : ServicoImendes, IServicoImendes
    {
        public EnumTipoDeServicoIMendes enumTipoDeServicoImendes { get; set; }
        public EnumTipoDeConsultaIMendes enumTipoDeConsultaImendes { get; set; }
        public RemoveDevolvidos()
        {
            this.enumTipoDeServicoImendes = EnumTipoDeServicoIMendes.RemoveDevolvidos;
            this.enumTipoDeConsultaImendes = EnumTipoDeConsultaIMendes.ConsultaEnviaRecebeDados;
            this.nomeServico = "REMOVEDEVOLVIDOS";
        }
    }
}
