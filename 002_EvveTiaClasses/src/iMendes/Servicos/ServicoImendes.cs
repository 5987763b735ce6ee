/*
 * Fields shared by the service requests: the service name and the data sent.
 */
namespace EvveTia.Classes.iMendes.Servicos
{
    public class ServicoImendes
    {
        public string nomeServico { get; set; }
        public string dados { get; set; }
    }
}
