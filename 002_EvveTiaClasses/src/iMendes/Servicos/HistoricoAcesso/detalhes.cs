/*
 * Data shape for one access-history detail entry, with a date, method, message and three text
 * fields.
 */
using System;

namespace EvveTia.Classes.iMendes.Servicos.HistoricoAcesso
{
    public class detalhes
    {
        public DateTime Data { get; set; }
        public string metodo { get; set; }
        public string Msg { get; set; }
        public string requisicoes { get; set; }
        public string enviados { get; set; }
        public string retornados { get; set; }
    }
}
