/*
 * Holds record D201 as strings, with REG always reading "D201"; unlike RegD501, its PIS fields
 * have no NAT_BC_CRED.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD201 {
        public string REG => "D201";
        public string CST_PIS { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string COD_CTA { get; set; }
    }
}
