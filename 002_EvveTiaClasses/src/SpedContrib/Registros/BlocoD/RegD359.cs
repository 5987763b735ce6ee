/*
 * Holds record D359 as strings: REG always reads "D359", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD359 {
        public string REG => "D359";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
