/*
 * Holds the fields of record D105 as strings, with REG always reading "D105"; it carries the
 * COFINS counterparts of the PIS fields in RegD101, plus IND_NAT_FRT and COD_CTA.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD {
    public class RegD105 {
        public string REG => "D105";
        public string IND_NAT_FRT { get; set; }
        public string CST_COFINS { get; set; }
        public string NAT_BC_CRED { get; set; }
        public string VL_ITEM { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
    }
}
