/*
 * Plain data holder for one day number and a description, with decimal totals such as VendaTotal,
 * Comissao and TicketMedio and an int Atendimentos count; it computes nothing.
 */
namespace EvveTia.Classes.Gestao
{
    public class VendaDiaVendedor
    {
        public string Descricao { get; set; }
        public int Dia { get; set; }
        public decimal VendaTotal { get; set; }
        public decimal Comissao { get; set; }
        public decimal VcContribuicao { get; set; }
        public decimal PContribuicao { get; set; }
        public int Atendimentos { get; set; }
        public decimal TicketMedio { get; set; }
    }
}
