/*
 * Holds record F600 as strings, with REG always reading "F600". One VL_RET total sits beside
 * separate VL_RET_PIS and VL_RET_COFINS values, and the class does not relate them to each other.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF600 {
        public string REG => "F600";
        public string IND_NAT_RET { get; set; }
        public string DT_RET { get; set; }
        public string VL_BC_RET { get; set; }
        public string VL_RET { get; set; }
        public string COD_REC { get; set; }
        public string IND_NAT_REC { get; set; }
        public string CNPJ { get; set; }
        public string VL_RET_PIS { get; set; }
        public string VL_RET_COFINS { get; set; }
        public string IND_DEC { get; set; }
    }
}
