/*
 * Holds one row of the cash-closing totals, comparing the counted amount against the expected
 * total.
 */
namespace EvveTia.Classes.Caixa
{
    public class CamposFechamentoCaixa
    {
        public int Codigo { get; set; }
        public string Descricao { get; set; }
        public int Cupons { get; set; }
        public decimal Valor { get; set; }
        public decimal Total { get; set; }
        /// <summary>
        /// Difference is Valor minus Total, for example Valor 100 and Total 90 give 10.
        /// </summary>
        public decimal Diferenca { get => (Valor - Total); }

    }
}
