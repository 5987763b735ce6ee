/*
 * Holds record F205 as strings, with REG always reading "F205". It has no VL_PIS or VL_COFINS;
 * instead, each tax records its credit as the _ACUM, _DESC_ANT, _DESC and _DESC_FUT amounts.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF205 {
        public string REG => "F205";
        public string VL_CUS_INC_ACUM_ANT { get; set; }
        public string VL_CUS_INC_PER_ESC { get; set; }
        public string VL_CUS_INC_ACUM { get; set; }
        public string VL_EXC_BC_CUS_INC_ACUM { get; set; }
        public string VL_BC_CUS_INC { get; set; }
        /// <summary>
        /// Neither tax group has its own VL_BC field: VL_BC_CUS_INC above is the only base value in
        /// the record, and each group adds just CST, ALIQ and its credit amounts.
        /// </summary>
        public string CST_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_CRED_PIS_ACUM { get; set; }
        public string VL_CRED_PIS_DESC_ANT { get; set; }
        public string VL_CRED_PIS_DESC { get; set; }
        public string VL_CRED_PIS_DESC_FUT { get; set; }
        public string CST_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_CRED_COFINS_ACUM { get; set; }
        public string VL_CRED_COFINS_DESC_ANT { get; set; }
        public string VL_CRED_COFINS_DESC { get; set; }
        public string VL_CRED_COFINS_DESC_FUT { get; set; }
    }
}
