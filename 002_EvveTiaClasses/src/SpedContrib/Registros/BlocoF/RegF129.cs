/*
 * Holds record F129 as strings: REG always reads "F129", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF129 {
        public string REG => "F129";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
