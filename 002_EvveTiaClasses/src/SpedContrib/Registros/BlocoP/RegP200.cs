/*
 * Holds record P200 as strings, with REG always reading "P200". It holds PER_REF, four VL_TOT
 * amounts and COD_REC, all settable.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP200 {
        public string REG => "P200";
        public string PER_REF { get; set; }
        public string VL_TOT_CONT_APU { get; set; }
        public string VL_TOT_AJ_REDUC { get; set; }
        public string VL_TOT_AJ_ACRES { get; set; }
        public string VL_TOT_CONT_DEV { get; set; }
        public string COD_REC { get; set; }
    }
}
