/*
 * Holds record P001 as strings: REG always reads "P001", IND_MOV is settable.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP001 {
        public string REG => "P001";
        public string IND_MOV { get; set; }
    }
}
