/*
 * Holds record D209 as strings: REG always reads "D209", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD209 {
        public string REG => "D209";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
