/*
 * Holds record F210 as strings, with REG always reading "F210". VL_BC_CRED is the single base
 * shared by the PIS and COFINS groups, which hold VL_CRED_PIS_UTIL and VL_CRED_COFINS_UTIL.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF210 {
        public string REG => "F210";
        public string VL_CUS_ORC { get; set; }
        public string VL_EXC { get; set; }
        public string VL_CUS_ORC_AJU { get; set; }
        public string VL_BC_CRED { get; set; }
        public string CST_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_CRED_PIS_UTIL { get; set; }
        public string CST_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_CRED_COFINS_UTIL { get; set; }
    }
}
