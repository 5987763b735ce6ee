/*
 * Holds record F001 as strings: REG always reads "F001", IND_MOV is settable.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF001 {
        public string REG => "F001";
        public string IND_MOV { get; set; }
    }
}
