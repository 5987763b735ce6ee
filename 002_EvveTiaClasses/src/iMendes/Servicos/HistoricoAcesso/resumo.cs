/*
 * Data shape for the access-history summary: first and last consumption dates, three
 * pending-product counts and a start-date text.
 */
using System;

namespace EvveTia.Classes.iMendes.Servicos.HistoricoAcesso
{
    public class resumo
    {
        public DateTime dataPrimeiroConsumo { get; set; }
        public DateTime dataUltimoConsumo { get; set; }
        public int produtosPendentes_Interno { get; set; }
        public int produtosPendentes_EAN { get; set; }
        public int produtosPendentes_Devolvidos { get; set; }
        public string produtosPendentes_DataInicio { get; set; }
    }
}
