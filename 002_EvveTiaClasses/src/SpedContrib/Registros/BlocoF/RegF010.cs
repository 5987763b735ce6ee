/*
 * Holds record F010 as strings: REG always reads "F010", CNPJ is settable.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF010 {
        public string REG => "F010";
        public string CNPJ { get; set; }
    }
}
