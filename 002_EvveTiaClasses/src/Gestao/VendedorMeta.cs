/*
 * Plain data holder for one seller on one day, identified by day number and name and by seller
 * code and name. Each Meta double is paired with a Venda double: overall, Med and Perf, with G1
 * and G2 variants of the last two. Nothing here computes or checks these values.
 */
namespace EvveTia.Classes.Gestao
{
    public class VendedorMeta
    {
        public int Dia { get; set; }
        public string NomeDia { get; set; }
        public int CodVendedor { get; set; }
        public string NomeVendedor { get; set; }
        public double MetaGeral { get; set; }
        public double VendaGeral { get; set; }
        public double MetaMed { get; set; }
        public double VendaMed { get; set; }
        public double MetaMedG1 { get; set; }
        public double VendaMedG1 { get; set; }
        public double MetaMedG2 { get; set; }
        public double VendaMedG2 { get; set; }
        public double MetaPerf { get; set; }
        public double VendaPerf { get; set; }
        public double MetaPerfG1 { get; set; }
        public double VendaPerfG1 { get; set; }
        public double MetaPerfG2 { get; set; }
        public double VendaPerfG2 { get; set; }

        /// <summary>
        /// A second set of seven doubles, one for each Meta field above, kept apart from them;
        /// nothing in this class copies one set into the other.
        /// </summary>
        public double MetaOriginal { get; set; }
        public double MetaOriginalMed { get; set; }
        public double MetaOriginalMedG1 { get; set; }
        public double MetaOriginalMedG2 { get; set; }
        public double MetaOriginalPerf { get; set; }
        public double MetaOriginalPerfG1 { get; set; }
        public double MetaOriginalPerfG2 { get; set; }

        
    }
}
