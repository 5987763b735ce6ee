/*
 * Holds record F211 as strings: REG always reads "F211", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF211 {
        public string REG => "F211";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
