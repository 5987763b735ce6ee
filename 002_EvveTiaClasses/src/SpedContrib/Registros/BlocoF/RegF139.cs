/*
 * Holds record F139 as strings: REG always reads "F139", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF139 {
        public string REG => "F139";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
