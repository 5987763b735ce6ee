/*
 * Holds record P199 as strings: REG always reads "P199", plus NUM_PROC and IND_PROC.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP199 {
        public string REG => "P199";
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
