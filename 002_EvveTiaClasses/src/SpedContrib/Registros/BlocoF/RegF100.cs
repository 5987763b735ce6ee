/*
 * Holds record F100 as strings, with REG always reading "F100". The blank lines split the
 * properties into four groups: operation data, a PIS group, a COFINS group, and credit and
 * accounting fields. Each PIS property has a COFINS twin.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF100 {
        public string REG => "F100";
        public string IND_OPER { get; set; }
        public string COD_PART { get; set; }
        public string COD_ITEM { get; set; }
        public string DT_OPER { get; set; }
        public string VL_OPER { get; set; }

        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }

        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }

        /// <summary>
        /// NAT_BC_CRED and IND_ORIG_CRED sit outside both tax groups, so a single value serves PIS
        /// and COFINS alike.
        /// </summary>
        public string NAT_BC_CRED { get; set; }
        public string IND_ORIG_CRED { get; set; }
        public string COD_CTA { get; set; }
        public string COD_CCUS { get; set; }
        public string DESC_DOC_OPER { get; set; }
    }
}
