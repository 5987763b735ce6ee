/*
 * Holds record P990 as strings: REG always reads "P990", and QTD_LIN_P holds a count as text.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP990 {
        public string REG => "P990";
        public string QTD_LIN_P { get; set; }
    }
}
