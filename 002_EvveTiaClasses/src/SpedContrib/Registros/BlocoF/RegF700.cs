/*
 * Holds record F700 as strings, with REG always reading "F700". Deductions are split into
 * VL_DED_PIS and VL_DED_COFINS, beside one VL_BC_OPER and one CNPJ.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF700 {
        public string REG => "F700";
        public string IND_ORI_DED { get; set; }
        public string IND_NAT_DED { get; set; }
        public string VL_DED_PIS { get; set; }
        public string VL_DED_COFINS { get; set; }
        public string VL_BC_OPER { get; set; }
        public string CNPJ { get; set; }
        public string INF_COMP { get; set; }
    }
}
