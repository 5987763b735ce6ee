/*
 * Data shape for a returned product in the access history: ids, description, inclusion and return
 * dates, and reason.
 */
using System;

namespace EvveTia.Classes.iMendes.Servicos.HistoricoAcesso
{
    public class prodDevolvido
    {
        public string id { get; set; }
        public string codigo { get; set; }
        public string descricao { get; set; }
        public DateTime dtinclusao { get; set; }
        public DateTime dtdevolucao { get; set; }
        public string motivodevolucao { get; set; }
        
    }
}
