/*
 * Holds record D001 as strings: REG always reads "D001", IND_MOV is settable.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD001 {
        public string REG => "D001";
        public string IND_MOV { get; set; }
    }
}
