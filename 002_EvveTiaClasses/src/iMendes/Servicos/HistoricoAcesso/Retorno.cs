/*
 * Response shape for the access history service: a resumo, a list of detalhes and a list of
 * prodDevolvido entries.
 */
using System.Collections.Generic;
using EvveTia.Classes.iMendes.Servicos.HistoricoAcesso;


namespace EvveTia.Classes.iMendes.Servicos.HistoricoAcesso
{
    public class Retorno
    {
        public resumo resumo { get; set; }
        public List<detalhes> detalhes { get; set; }
        public List<prodDevolvido> prodDevolvidos { get; set; }
    }
}
