/*
 * Holds record D309 as strings: REG always reads "D309", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD309 {
        public string REG => "D309";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
