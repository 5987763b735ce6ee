/*
 * Holds record D010 as strings: REG always reads "D010"; CNPJ and IND_ESCRI are settable.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD010 {
        public string REG => "D010";
        public string CNPJ { get; set; }
        public string IND_ESCRI { get; set; }
    }
}
