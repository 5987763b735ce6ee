/*
 * Holds record F800 as strings, with REG always reading "F800". It pairs VL_CRED_PIS and
 * VL_CRED_COFINS with event data such as DT_EVEN and CNPJ_SUCED, plus PER_CRED_CIS.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF800 {
        public string REG => "F800";
        public string IND_NAT_EVEN { get; set; }
        public string DT_EVEN { get; set; }
        public string CNPJ_SUCED { get; set; }
        public string PA_CONT_CRED { get; set; }
        public string COD_CRED { get; set; }
        public string VL_CRED_PIS { get; set; }
        public string VL_CRED_COFINS { get; set; }
        public string PER_CRED_CIS { get; set; }
    }
}
