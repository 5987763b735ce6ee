/*
 * Holds record P210 as strings, with REG always reading "P210". It holds IND_AJ and VL_AJ, along
 * with COD_AJ, NUM_DOC, DESCR_AJ and DT_REF.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP210 {
        public string REG => "P210";
        public string IND_AJ { get; set; }
        public string VL_AJ { get; set; }
        public string COD_AJ { get; set; }
        public string NUM_DOC { get; set; }
        public string DESCR_AJ { get; set; }
        public string DT_REF { get; set; }
    }
}
