/*
 * Holds record F111 as strings: REG always reads "F111", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF111 {
        public string REG => "F111";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
