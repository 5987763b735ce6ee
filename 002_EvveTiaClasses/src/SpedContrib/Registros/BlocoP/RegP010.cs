/*
 * Holds record P010 as strings: REG always reads "P010", CNPJ is settable.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP010 {
        public string REG => "P010";
        public string CNPJ { get; set; }
    }
}
