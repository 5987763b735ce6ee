/*
 * Holds record F130 as strings, with REG always reading "F130". It follows the F120 layout but
 * adds MES_OPER_AQUIS, VL_OPER_AQUIS, VL_BC_CRED and IND_NR_PARC ahead of the paired PIS and
 * COFINS fields.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF130 {
        public string REG => "F130";
        public string NAT_BC_CRED { get; set; }
        public string IDENT_BEM_IMOB { get; set; }
        public string IND_ORIG_CRED { get; set; }
        public string IND_UTIL_BEM_IMOB { get; set; }
        /// <summary>
        /// The month and the amounts stay strings, so their format is set by whoever fills the
        /// record, not here.
        /// </summary>
        public string MES_OPER_AQUIS { get; set; }
        public string VL_OPER_AQUIS { get; set; }
        public string PARC_OPER_NAO_BC_CRED { get; set; }
        public string VL_BC_CRED { get; set; }
        public string IND_NR_PARC { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string COD_CTA { get; set; }
        public string COD_CCUS { get; set; }
        public string DESC_BEM_IMOB { get; set; }
    }
}
