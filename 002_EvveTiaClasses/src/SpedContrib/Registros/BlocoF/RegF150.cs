/*
 * Holds record F150 as strings, with REG always reading "F150". It carries stock base values and,
 * in place of VL_PIS and VL_COFINS, credit values named VL_CRED_PIS and VL_CRED_COFINS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF150 {
        public string REG => "F150";
        public string NAT_BC_CRED { get; set; }
        public string VL_TOT_EST { get; set; }
        public string EST_IMP { get; set; }
        public string VL_BC_EST { get; set; }
        public string VL_BC_MEN_EST { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_CRED_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_CRED_COFINS { get; set; }
        /// <summary>
        /// DESC_EST comes before COD_CTA here, the reverse of the order used for the free text in
        /// F120 and F130.
        /// </summary>
        public string DESC_EST { get; set; }
        public string COD_CTA { get; set; }
    }
}
