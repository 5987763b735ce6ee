/*
 * Pairs a Limite amount with a Compras total, both stored as double.
 */
namespace EvveTia.Classes.Geral
{
    public struct SaldoConvenio
    {
        public double  Limite { get; set; }
        public double Compras { get; set; }
    }

}
