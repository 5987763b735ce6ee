/*
 * Holds record D509 as strings: REG always reads "D509", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD509 {
        public string REG => "D509";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
