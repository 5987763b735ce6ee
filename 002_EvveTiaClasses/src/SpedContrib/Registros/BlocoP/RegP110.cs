/*
 * Holds record P110 as strings, with REG always reading "P110", plus NUM_CAMPO, COD_SOLDAREN,
 * SOLDAREN_VALOR and INF_COMPL.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP110 {
        public string REG => "P110";
        public string NUM_CAMPO { get; set; }
        public string COD_SOLDAREN { get; set; }
        public string SOLDAREN_VALOR { get; set; }
        public string INF_COMPL { get; set; }
    }
}
