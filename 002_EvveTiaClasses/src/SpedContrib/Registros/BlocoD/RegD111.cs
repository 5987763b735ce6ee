/*
 * Holds record D111 as strings: REG always reads "D111", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD111 {
        public string REG => "D111";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
