/*
 * Carries decimal G2 goal and sales figures for one seller code, both overall and for the day,
 * with no logic of its own.
 */
namespace EvveTia.Classes.Gestao
{
    public class VendaVendedorG2
    {
        public int CodVendedor { get; set; }
        public decimal MetaGeralG2 { get; set; }
        public decimal VendaGeralG2 { get; set; }
        public decimal MetaInicialG2 { get; set; }
        public decimal MetaG2Dia { get; set; }
        public decimal VendaG2Dia { get; set; }
    }
}
