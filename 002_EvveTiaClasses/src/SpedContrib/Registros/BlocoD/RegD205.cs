/*
 * Holds record D205 as strings, with REG always reading "D205"; it mirrors RegD201, with COFINS in
 * place of PIS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD205 {
        public string REG => "D205";
        public string CST_COFINS { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
