/*
 * Holds record F990 as strings: REG always reads "F990", and QTD_LIN_F holds a count as text.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF990 {
        public string REG => "F990";
        public string QTD_LIN_F { get; set; }
    }
}
