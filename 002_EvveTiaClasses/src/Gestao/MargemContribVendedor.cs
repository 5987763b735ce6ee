/*
 * Carries one seller's number, name and decimal figures, namely monthly and daily meta, sales,
 * commission and PLB, including per-day values, with no logic of its own.
 */
namespace EvveTia.Classes.Gestao
{
    public class MargemContribVendedor
    {
        public int NroVendedor { get; set; }

        public string NomeVendedor { get; set; }

        public decimal MetaMes { get; set; }

        public decimal MetaDiariaInicial { get; set; }

        public decimal VendaGeral { get; set; }

        public decimal Comissao { get; set; }

        public decimal PLB { get; set; }

        public decimal MetaGeralDia { get; set; }

        public decimal VendaGeralDia { get; set; }

        public decimal PlbDia { get; set; }
        
    }
}
