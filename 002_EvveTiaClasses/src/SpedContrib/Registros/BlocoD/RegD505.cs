/*
 * Holds record D505 as strings, with REG always reading "D505"; it is the COFINS counterpart of
 * RegD501, including NAT_BC_CRED.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD505 {
        public string REG => "D505";
        public string CST_COFINS { get; set; }
        public string VL_ITEM { get; set; }
        public string NAT_BC_CRED { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
